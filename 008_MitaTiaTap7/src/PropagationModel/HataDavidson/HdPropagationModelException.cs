/*
 * Hata-Davidson errors get their own type, so handlers can tell them apart from Egli failures or
 * catch both through PropagationModelException.
 */
namespace MitaTia.Tap7.PropagationModel.HataDavidson
{
    /// <summary>
    /// Hata-Davidson伝搬モデルの例外
    /// </summary>
    public class HdPropagationModelException : PropagationModelException
    {
    	public HdPropagationModelException()
    	{
    	}
    
    	public HdPropagationModelException(string message)
    		: base(message)
    	{
    	}
    
    	public HdPropagationModelException(string message, System.Exception inner)
    		: base(message, inner)
    	{
    	}
    }
}
