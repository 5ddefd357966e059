/*
 * Contract for a boolean callback that receives a caller object and a full file path.
 */
namespace BeldaTia
{
    public interface IUIReessayerCreationFichier
    {
        bool UIDemanderReessayerCreationFichier(object ipAppelant, string ipCheminCompletFichier);
    }
}
