using System;

namespace BeldaTia
{
  /// <summary>
  /// Exception lancée en cas d'erreur de programmation illisible
  /// </summary>
  public class ImpossibleException : Exception
  {
    /// <summary>
    /// The message goes to Exception unchanged; no inner exception is carried.
    /// </summary>
    public ImpossibleException(string ipMessage)
      : base(ipMessage)
    {

    }
  }
}
