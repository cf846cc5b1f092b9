/*
 * A panel that shows its own scroll bars when it is smaller than a set minimum size, and scrolls
 * by moving its child controls. OnResize compares ASMinSize with the current size, then places,
 * sizes and sets the range of each bar and shows or hides it. It also records in AreaUtile the
 * space the bars leave free. When a bar's value changes, its handler shifts every other child by
 * the change since the last value. ASMinSize takes effect only at the next resize.
 */
using System;
using System.Windows.Forms;
using System.Drawing;


namespace YATM.Windows.Forms
{
    public class AutoScrollPanel: Panel, IDisposable
    {
        /// <summary>
        /// Pixel thickness of each bar, also taken off the usable area when a bar is shown.
        /// </summary>
        const int BTHICK= 13;
        private Size minSize;
        private VScrollBar vb;
        private HScrollBar hb;
        /// <summary>
        /// lx and ly keep each bar's last value so the handlers move children only by the
        /// difference, stored in dx and dy.
        /// </summary>
        private int lx, ly, dx, dy;
        private Size areaUtile;

        public AutoScrollPanel()

        {
            vb= new VScrollBar();
            hb= new HScrollBar();
            vb.Visible= false;
            hb.Visible= false;
            this.Controls.Add(vb);
            this.Controls.Add(hb);
            vb.ValueChanged+= new EventHandler(vb_ValueChanged);
            hb.ValueChanged+= new EventHandler(hb_ValueChanged);
            // Only OnResize updates this after construction.
            areaUtile = this.Size;
        }

        void hb_ValueChanged(object sender, EventArgs e)
        {
            // For example, a value going from 10 to 25 gives dx 15, so each child moves 15 pixels
            // left.
            dx= hb.Value- lx;
            lx= hb.Value;
            foreach(Control ctl in this.Controls)
            {
                // The bars are skipped so they stay fixed at the panel's edges.
                if(!(ctl is ScrollBar))
                    ctl.Left-= dx;
            }
        }

        void vb_ValueChanged(object sender, EventArgs e)
        {
            dy= vb.Value- ly;
            ly= vb.Value;
            foreach(Control ctl in this.Controls)
            {
                if(!(ctl is ScrollBar))
                    ctl.Top-= dy;
            }
        }
    
        public Size ASMinSize{
            get{return minSize; }
            set{ minSize= value; }
        }

        public Size AreaUtile
        {
            get { return areaUtile; }
        }

   
        protected override void OnResize(EventArgs e)
        {
            base.OnResize (e);
            if(minSize.Width> this.Width)
            {
                areaUtile.Height= this.Height- BTHICK;
                hb.Location= new Point(0, this.Height- BTHICK);
                hb.Size= new Size(this.Width- BTHICK, BTHICK);
                // When the vertical bar is also shown, its strip hides BTHICK more pixels, so the
                // range grows by that much. For example, a minimum width of 300, a width of 240
                // and both overflowing give 60 + 13 = 73. A drag stops at Maximum - LargeChange
                // + 1, so LargeChange - 1 more lets it reach the end of that range.
                hb.Maximum= minSize.Width- this.Width
                    + ((minSize.Height> this.Height) ? BTHICK: 0) + hb.LargeChange- 1;
                hb.Visible= true;
            }
            else
            {
                hb.Visible= false;
                // Returning the value to 0 runs the handler, which moves the children back by the
                // stored offset.
                hb.Value= 0;
                areaUtile.Height= this.Height;
            }
            if(minSize.Height> this.Height)
            {
                areaUtile.Width= this.Width- BTHICK;
                vb.Location= new Point(this.Width- BTHICK, 0);
                vb.Size= new Size(BTHICK, this.Height- BTHICK);
                // Same range sum as the horizontal bar, with the two directions swapped.
                vb.Maximum= minSize.Height- this.Height
                    + ((minSize.Width> this.Width)? BTHICK: 0) + vb.LargeChange- 1;
                vb.Visible= true;
            }
            else
            {
                vb.Visible= false;
                vb.Value= 0;
                areaUtile.Width = this.Width;
            }            
        }

        #region IDisposable Membres

        void IDisposable.Dispose()
        {
            this.Dispose();
        }

        #endregion
    }
}
