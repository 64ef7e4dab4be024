/*
 * Egli-model errors get their own type, which can be caught on its own or through
 * PropagationModelException.
 */
namespace MitaTia.Tap7.PropagationModel.Egli
{
    /// <summary>
    /// Egli伝搬モデルの例外
    /// </summary>
    public class EgPropagationModelException : PropagationModelException
    {
    	public EgPropagationModelException()
    	{
    	}
    
    	public EgPropagationModelException(string message)
    		: base(message)
    	{
    	}
    
    	/// <summary>
    	/// Passes the message and the causing exception unchanged to the base constructor.
    	/// </summary>
    	public EgPropagationModelException(string message, System.Exception inner)
    		: base(message, inner)
    	{
    	}
    }
}
