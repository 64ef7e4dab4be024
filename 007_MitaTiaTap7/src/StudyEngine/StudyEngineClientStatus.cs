/*
 * Lists the client states with explicit values 0 to 2, so Disconnected is the default and
 * NotAvailable is kept apart from a plain disconnect.
 */
namespace MitaTia.Tap7.StudyEngine
{
    public enum StudyEngineClientStatus
    {
        Disconnected = 0,
        Connected = 1,
        NotAvailable = 2
    }
}
