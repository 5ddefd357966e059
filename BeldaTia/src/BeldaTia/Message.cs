namespace BeldaTia
{
    /// <summary>
    /// Classe de base des messages.
    /// </summary>
    public abstract class Message
    {
    }
}
