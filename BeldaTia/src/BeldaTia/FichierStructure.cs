using System;
using System.IO;
using System.Runtime.InteropServices;

namespace BeldaTia
{
    /// <summary>
    /// Fichier d'enregistrements de taille fixe d'une structure T, marshalée selon son StructLayout.
    /// </summary>
    public class FichierStructure<T> where T : struct
    {
        private readonly FileStream _Flux;
        private readonly int _TailleBloc = Marshal.SizeOf(typeof(T));

        public FichierStructure(string ipCheminFichier, FileMode ipMode, FileAccess ipAcces)
        {
            _Flux = new FileStream(ipCheminFichier, ipMode, ipAcces);
        }

        /// <summary>
        /// Position courante, en nombre de blocs.
        /// </summary>
        public int PositionBloc
        {
            get { return (int)(_Flux.Position / _TailleBloc); }
            set { _Flux.Position = (long)value * _TailleBloc; }
        }

        /// <summary>
        /// Nombre de blocs complets du fichier.
        /// </summary>
        public int NombreBloc
        {
            get { return (int)(_Flux.Length / _TailleBloc); }
        }

        /// <summary>
        /// Ecrit le bloc à la position courante et passe au suivant ; il est aussitôt visible dans le fichier.
        /// </summary>
        public void EcrireBloc(T ipBloc)
        {
            byte[] octets = new byte[_TailleBloc];
            IntPtr memoire = Marshal.AllocHGlobal(_TailleBloc);
            try
            {
                // Zeros first, so a field left empty is written as zeros.
                Marshal.Copy(octets, 0, memoire, _TailleBloc);
                Marshal.StructureToPtr(ipBloc, memoire, false);
                Marshal.Copy(memoire, octets, 0, _TailleBloc);
            }
            finally
            {
                Marshal.FreeHGlobal(memoire);
            }
            _Flux.Write(octets, 0, _TailleBloc);
            _Flux.Flush();
        }

        /// <summary>
        /// Lit le bloc suivant ; False en fin de fichier.
        /// </summary>
        public bool LireBloc(ref T opBloc)
        {
            byte[] octets = new byte[_TailleBloc];
            if (_Flux.Read(octets, 0, _TailleBloc) < _TailleBloc)
            {
                return false;
            }
            IntPtr memoire = Marshal.AllocHGlobal(_TailleBloc);
            try
            {
                Marshal.Copy(octets, 0, memoire, _TailleBloc);
                opBloc = (T)Marshal.PtrToStructure(memoire, typeof(T));
            }
            finally
            {
                Marshal.FreeHGlobal(memoire);
            }
            return true;
        }

        public void Fermer()
        {
            _Flux.Close();
        }
    }
}
