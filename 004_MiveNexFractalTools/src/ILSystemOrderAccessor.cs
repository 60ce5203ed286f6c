using System.Windows.Forms;
using MiveNex.LSystemTools;
using MiveNex.Geometry;

namespace MiveNex.FractalTools
{
    /// <summary>
    /// Enables access to the order of an LSystem without publicly accessing 
    /// the LSystem itself.
    /// </summary>
    public interface ILSystemOrderAccessor
    {
        /// <summary>
        /// The order for the LSystem.
        /// </summary>
        int Order { get; set; }
    }
}
