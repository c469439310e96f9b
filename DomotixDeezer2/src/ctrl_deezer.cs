/*
 * Web control that tells when the playing song ends by reading its own pixels once a second. Each
 * tick copies the window into a bitmap, scans the progress bar row for its filled colour and turns
 * the first other pixel into a percentage. evt_song_ended is raised when that percentage rises to
 * 99 or more. enable_progress must be called to start the timer, and disable_progress stops it.
 */
using System;
using PeldaVan;
using DomotixTools;

using Microsoft.VisualBasic;

namespace DomotixDeezer2
{
    using System.Windows.Forms;

    using System.Drawing;

    public class ctrl_deezer : ctrl_web
    {
        public delegate void evt_song_endedEventHandler();
        public event evt_song_endedEventHandler evt_song_ended;

        /// <summary>
        /// The progress bar track in window pixels runs at row 8 from x 44 to 183, which is 139
        /// pixels wide.
        /// </summary>
        private const int progress_x_start = 44;
        private const int progress_x_stop = 183;
        private const int progress_y = 8;
        private Color couleur_avanceemnt;
        private int last_avancement;

        private Timer _tim;

        /// <summary>
        /// The setter moves the Tick handler to the new timer, so setting null also unhooks it.
        /// </summary>
        private Timer tim
        {
            get
            {
                return _tim;
            }

            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                if (_tim != null)
                {
                    _tim.Tick -= this.tim_Tick;
                }
                _tim = value;
                if (_tim != null)
                {
                    _tim.Tick += this.tim_Tick;
                }
            }
        }

        public ctrl_deezer()
        {
            couleur_avanceemnt = Color.FromArgb(255, 51, 51, 49);
        }


        public void enable_progress()
        {
            // Only one timer runs; calling this again while one exists does nothing.
            if (Information.IsNothing(tim))
            {
                tim = new System.Windows.Forms.Timer();
                tim.Interval = 1000;
                tim.Start();
            }
        }

        public void disable_progress()
        {
            if (Information.IsNothing(tim) == false)
            {
                try
                {
                    tim.Stop();
                    tim.Dispose();
                    tim = null;
                }
                catch (Exception ex)
                {
                }
            }
        }

        private void tim_Tick(object sender, System.EventArgs e)
        {
            int i_avancement = 0;
            Bitmap bmp_screen = null;
            Graphics graphics_screen = null;
            Graphics graps = null;

            try
            {
                int i = 0;
                bmp_screen = new Bitmap(this.Width, this.Height);
                graphics_screen = Graphics.FromImage(bmp_screen);
                graps = Graphics.FromHwnd(Handle);
                cls_api.BitBlt(graphics_screen.GetHdc(), 0, 0, this.Width, this.Height, graps.GetHdc(), 0, 0, 13369376);
                graphics_screen.ReleaseHdc();
                graps.ReleaseHdc();

                for (i = progress_x_start; i <= progress_x_stop; i++)
                {
                    // Stops at the first pixel that is not the filled colour, which is where the
                    // filled part ends.
                    if (bmp_screen.GetPixel(i, progress_y) != couleur_avanceemnt)
                    {
                        break;
                    }
                }
                i_avancement = 0;
                // If no other pixel is found before x 183, progress stays 0. For example, a first
                // other pixel at x 113 gives (113-44)/139*100 = 49.6, rounded to 50.
                if (i < progress_x_stop)
                {
                    i_avancement = Convert.ToInt32(Math.Round((i - progress_x_start) / 139d * 100d));
                }

                // Fires only on a rise to 99 or more (first other pixel at x 181 or 182), so a
                // value that stays at 99 raises the event once.
                if (i_avancement >= 99 && last_avancement < i_avancement)
                {
                    if (evt_song_ended != null)
                    {
                        evt_song_ended();
                    }
                }
                last_avancement = i_avancement;
            }

            catch (Exception ex)
            {
            }
        }
    }
}
