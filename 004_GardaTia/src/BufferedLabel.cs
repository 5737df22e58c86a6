/*
 * A Label that draws itself through a double buffer, repainting fully on each resize and painting
 * only during WM_PAINT.
 */
using System.Windows.Forms;
using System.Windows.Forms.Design;

namespace GardaTia  
{
    public class BufferedLabel: Label
    {
        public BufferedLabel() : base()
        {
            SetStyle(ControlStyles.UserPaint |  
               ControlStyles.ResizeRedraw | 
               ControlStyles.AllPaintingInWmPaint | 
               ControlStyles.DoubleBuffer, true); 
        }
    }
}
