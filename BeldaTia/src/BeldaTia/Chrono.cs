using System.Diagnostics;

namespace BeldaTia
{
    /// <summary>
    /// Mesure le temps écoulé depuis sa création.
    /// </summary>
    public class Chrono
    {
        private readonly Stopwatch _Chrono = Stopwatch.StartNew();

        /// <summary>
        /// Temps écoulé en millisecondes depuis la création.
        /// </summary>
        public long TempsMs
        {
            get { return _Chrono.ElapsedMilliseconds; }
        }

        public override string ToString()
        {
            return TempsMs + " ms";
        }
    }
}
