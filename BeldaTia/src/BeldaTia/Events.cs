/*
 * Delegate signatures carrying either a text message or a minimum, maximum and current value.
 */
namespace BeldaTia
{
    public delegate void MessageEventHandler(object source, string Message);
    public delegate void ProgressionEventHandler(object source, int Min, int Max, int Valeur);
}
