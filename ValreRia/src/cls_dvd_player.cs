/*
 * Plays a DVD inside a Windows Forms control through the DirectShow DVD graph builder, and turns
 * the graph's DVD events into readable status strings and .NET events for a host form. The first
 * play() builds the graph with GetInterfaces, makes the control the owner of the video window and
 * starts playback. After that, play, pause and stop drive the media control. The graph posts
 * WM_DVD_EVENT to the control, and WndProc then drains the queue in OnDvdEvent. That updates the
 * current time, chapter, title and menu mode, and UpdateFrameCaption refreshes the public strings.
 * CloseInterfaces undoes all of this and returns the state to Init, so the next play() rebuilds
 * the graph.
 */
namespace ValreRia
{
    /// <summary>
    /// A Control, not a bare window, because its Handle becomes the owner of the DirectShow video
    /// window and the target for graph notifications, and its mouse and resize events are forwarded
    /// to DVD navigation.
    /// </summary>
    public class cls_dvd_player: System.Windows.Forms.Control
    {
        #region Variables locales

        private cls_dvd_player.evt_wnd_procEventHandler evt_wnd_procEvent;
        private cls_dvd_player.evt_mouse_downEventHandler evt_mouse_downEvent;
        private cls_dvd_player.evt_mouse_moveEventHandler evt_mouse_moveEvent;
        /// <summary>
        /// Has the form "chapter/count", for example "3/12". UpdateFrameCaption rewrites it, and it
        /// stays null until the first DVD event arrives.
        /// </summary>
        public string current_chapitre;
        /// <summary>
        /// Has the form "title/titleCount", where the count comes from get_title_number.
        /// </summary>
        public string current_title;
        public string duration;
        /// <summary>
        /// This and the three fields around it hold text made by
        /// DomotixTools.cls_tools.second_to_time from a number of seconds. Subscribers should read
        /// them inside the information-changed handler.
        /// </summary>
        public string elapsed_time;
        public string remaining_time;
        /// <summary>
        /// Filled by GetNumberOfChapters for currnTitle each time UpdateFrameCaption runs.
        /// </summary>
        public int chapter_count;
        private cls_dvd_player.evt_playing_state_changeEventHandler evt_playing_state_changeEvent;
        private cls_dvd_player.evt_information_has_changeEventHandler evt_information_has_changeEvent;


        /// <summary>
        /// Starts false on every new instance, and the constructor sets it true before its DirectX
        /// check.
        /// </summary>
        private bool firstActive;
        /// <summary>
        /// Backing field of the playState property. Write through the property so that the
        /// state-change event fires.
        /// </summary>
        private cls_dvd_player.enumPlayState _playState;
        /// <summary>
        /// Set only from still and button events in OnDvdEvent. It decides whether mouse moves
        /// highlight buttons and whether play() sends StillOff.
        /// </summary>
        private cls_dvd_player.enumMenuMode menuMode;
        private bool fullScreen;

        /// <summary>
        /// Command option passed to PlayAtTime and the chapter commands. CloseInterfaces releases
        /// the COM command it holds and clears it.
        /// </summary>
        private DShowNET.Dvd.OptIDvdCmd cmdOption;
        /// <summary>
        /// True only while FirstPlayDvd builds the graph. A DvdCmdStart event that arrives in that
        /// window is written to the trace.
        /// </summary>
        private bool pendingCmd;
        /// <summary>
        /// The COM interfaces from here to videoStep all come from one graph that GetInterfaces
        /// builds, and CloseInterfaces releases or clears them together. Null means there is no
        /// graph.
        /// </summary>
        private DShowNET.Dvd.IDvdGraphBuilder dvdGraph;
        private DShowNET.Dvd.IDvdControl2 dvdCtrl;
        private DShowNET.Dvd.IDvdInfo2 dvdInfo;
        private DShowNET.IVideoWindow videoWin;
        private DShowNET.IGraphBuilder graphBuilder;
        private DShowNET.IMediaControl mediaCtrl;
        private DShowNET.IMediaEventEx mediaEvt;
        private DShowNET.IVideoFrameStep videoStep;
        /// <summary>
        /// Last time reported by the navigator, unpacked from a DvdCurrentHmsfTime event. Seeking
        /// and the elapsed and remaining texts are based on it.
        /// </summary>
        private DShowNET.Dvd.DvdTimeCode currnTime;
        /// <summary>
        /// Refreshed by GetTotalTitleTime in each UpdateFrameCaption call, so it follows the
        /// current title.
        /// </summary>
        private DShowNET.Dvd.DvdTimeCode TotalTitleTime;
        private int currnTitle;
        private int currnChapter;
        private DShowNET.Dvd.DvdDomain currnDomain;

        /// <summary>
        /// Private message (0x8002) that the graph is told to post to this control whenever DVD
        /// events are queued. WndProc takes it and calls OnDvdEvent.
        /// </summary>
        private const int WM_DVD_EVENT = 32770; // 0x8002

        /// <summary>
        /// Combined with the two clip styles below, it makes the video renderer's window a child
        /// that stays inside this control and does not paint over sibling or child windows.
        /// </summary>
        private const int WS_CHILD = 1073741824; // 0x40000000

        private const int WS_CLIPCHILDREN = 33554432; // 0x2000000

        private const int WS_CLIPSIBLINGS = 67108864; // 0x4000000

        #endregion
        #region Evenements

        public event cls_dvd_player.evt_wnd_procEventHandler evt_wnd_proc
        {
            // Synchronized add and remove accessors lock the instance, so concurrent subscribers
            // do not lose each other while Delegate.Combine or Delegate.Remove rebuilds the
            // invocation list.
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            add
            {
                this.evt_wnd_procEvent = (cls_dvd_player.evt_wnd_procEventHandler) System.Delegate.Combine(this.evt_wnd_procEvent, value);
            }
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            remove
            {
                this.evt_wnd_procEvent = (cls_dvd_player.evt_wnd_procEventHandler) System.Delegate.Remove(this.evt_wnd_procEvent, value);
            }
        }

        public event cls_dvd_player.evt_mouse_downEventHandler evt_mouse_down
        {
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            add
            {
                this.evt_mouse_downEvent = (cls_dvd_player.evt_mouse_downEventHandler) System.Delegate.Combine(this.evt_mouse_downEvent, value);
            }
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            remove
            {
                this.evt_mouse_downEvent = (cls_dvd_player.evt_mouse_downEventHandler) System.Delegate.Remove(this.evt_mouse_downEvent, value);
            }
        }

        public event cls_dvd_player.evt_mouse_moveEventHandler evt_mouse_move
        {
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            add
            {
                this.evt_mouse_moveEvent = (cls_dvd_player.evt_mouse_moveEventHandler) System.Delegate.Combine(this.evt_mouse_moveEvent, value);
            }
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            remove
            {
                this.evt_mouse_moveEvent = (cls_dvd_player.evt_mouse_moveEventHandler) System.Delegate.Remove(this.evt_mouse_moveEvent, value);
            }
        }

        #endregion
        #region Fonctions publiques
        protected override void WndProc(ref System.Windows.Forms.Message m)
        {
            // Graph notifications are handled here and never passed to the base class. Every other
            // message goes to base.WndProc unchanged.
            if(m.Msg == cls_dvd_player.WM_DVD_EVENT)
            {
                // The message can still arrive after CloseInterfaces has cleared mediaEvt. It is
                // then dropped instead of reading a released event queue.
                if(!Microsoft.VisualBasic.Information.IsNothing(this.mediaEvt))
                    this.OnDvdEvent();
            }
            else base.WndProc(ref m);
        }

        /// <summary>
        /// A click in the control activates the DVD button at that point. e.X and e.Y are client
        /// coordinates, which match the video window because ResizeVideoWindow puts it at 0,0.
        /// </summary>
        private void cls_pan_dvd_MouseDown(object sender, System.Windows.Forms.MouseEventArgs e)
        {
            if(Microsoft.VisualBasic.Information.IsNothing(this.dvdCtrl))
                return;

            DShowNET.DsPOINT dsPOINT;
            dsPOINT.X = e.X;
            dsPOINT.Y = e.Y;

            this.dvdCtrl.ActivateAtPosition(dsPOINT);
        }

        private void cls_pan_dvd_MouseMove(object sender, System.Windows.Forms.MouseEventArgs e)
        {
            // Hover highlighting works only while the disc shows selectable buttons. In Still or
            // No mode, moves are ignored.
            if(Microsoft.VisualBasic.Information.IsNothing(this.dvdCtrl) | this.menuMode != cls_dvd_player.enumMenuMode.Buttons)
                return;

            DShowNET.DsPOINT dsPOINT;
            dsPOINT.X = e.X;
            dsPOINT.Y = e.Y;

            this.dvdCtrl.SelectAtPosition(dsPOINT);
        }

        private void cls_pan_dvd_Resize(object sender, System.EventArgs e)
        {
            this.ResizeVideoWindow();
        }

        #endregion
        #region Evenements

        public event cls_dvd_player.evt_playing_state_changeEventHandler evt_playing_state_change
        {
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            add
            {
                this.evt_playing_state_changeEvent = (cls_dvd_player.evt_playing_state_changeEventHandler) System.Delegate.Combine(this.evt_playing_state_changeEvent, value);
            }
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            remove
            {
                this.evt_playing_state_changeEvent = (cls_dvd_player.evt_playing_state_changeEventHandler) System.Delegate.Remove(this.evt_playing_state_changeEvent, value);
            }
        }

        public event cls_dvd_player.evt_information_has_changeEventHandler evt_information_has_change
        {
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            add
            {
                this.evt_information_has_changeEvent = (cls_dvd_player.evt_information_has_changeEventHandler) System.Delegate.Combine(this.evt_information_has_changeEvent, value);
            }
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            remove
            {
                this.evt_information_has_changeEvent = (cls_dvd_player.evt_information_has_changeEventHandler) System.Delegate.Remove(this.evt_information_has_changeEvent, value);
            }
        }

        #endregion
        #region Fonctions publiques
        /// <summary>
        /// Hooks the control's own mouse and resize events and creates the command option, but
        /// builds no graph. That waits for the first play().
        /// </summary>
        public cls_dvd_player()
        {
            MouseDown+=new System.Windows.Forms.MouseEventHandler(cls_pan_dvd_MouseDown);
            MouseMove+=new System.Windows.Forms.MouseEventHandler(cls_pan_dvd_MouseMove);
            Resize+=new System.EventHandler(cls_pan_dvd_Resize);

            this.cmdOption = new DShowNET.Dvd.OptIDvdCmd();

            //Gestion première activation
            if(this.firstActive) return;
            this.firstActive = true;

            //check DirectX
            if(!DShowNET.DsUtils.IsCorrectDirectXVersion()) return;
            // Reached only when the DirectX check passes, so the black background is set only
            // then.
            this.BackColor = System.Drawing.Color.Black;
        }

        /// <summary>
        /// Any exception from starting or resuming playback is swallowed, so a failed play() leaves
        /// the state as it was.
        /// </summary>
        public void play()
        {
            try
            {
                // In the Init state no graph exists yet, so the whole graph is built and started
                // instead of simply resumed.
                if(this.playState == ValreRia.cls_dvd_player.enumPlayState.Init)
                {
                    this.FirstPlayDvd();
                    return;
                }

                // Calling play() while already Playing has no effect.
                if(Microsoft.VisualBasic.Information.IsNothing(this.mediaCtrl) | this.playState == ValreRia.cls_dvd_player.enumPlayState.Playing)
                    return;
                

                int i = this.mediaCtrl.Run();

                // HRESULTs of zero or above mean success. Only then is the state moved to Playing,
                // and that raises evt_playing_state_change.
                if(i >= 0)
                    this.playState = ValreRia.cls_dvd_player.enumPlayState.Playing;

                // A still frame does not go away when the graph runs, so the navigator is told to
                // release it. Button menus are left alone.
                if(this.menuMode == cls_dvd_player.enumMenuMode.Still & !Microsoft.VisualBasic.Information.IsNothing(this.dvdCtrl))
                    i = this.dvdCtrl.StillOff();
            }
            catch(System.Exception ex)
            {
            }
        }

        public void stop()
        {
            // & binds tighter than |, so this reads: no media control, or a state that is neither
            // Playing nor Paused. In those cases only the state is set to Stopped, and subscribers
            // still get the event.
            if(Microsoft.VisualBasic.Information.IsNothing(this.mediaCtrl) | (this.playState != ValreRia.cls_dvd_player.enumPlayState.Playing) & (this.playState != ValreRia.cls_dvd_player.enumPlayState.Paused))
            {
                this.playState = ValreRia.cls_dvd_player.enumPlayState.Stopped;
                return;
            }

            int i;
            i = this.mediaCtrl.Stop();

            if(i >= 0)
                this.playState = ValreRia.cls_dvd_player.enumPlayState.Stopped;
        }

        public void pause()
        {
            int i;

            // Pausing is allowed only from Playing. Pausing while paused, stopped or in Init does
            // nothing.
            if(Microsoft.VisualBasic.Information.IsNothing(this.mediaCtrl) | this.playState != ValreRia.cls_dvd_player.enumPlayState.Playing)
                return;
            

            i = this.mediaCtrl.Pause();
            if(i >= 0)
                this.playState=ValreRia.cls_dvd_player.enumPlayState.Paused;
        }

        /// <summary>
        /// Each assignment raises evt_playing_state_change with the new value, even when the value
        /// is unchanged. For example, CloseInterfaces raises it twice, first with Stopped and then
        /// with Init.
        /// </summary>
        private ValreRia.cls_dvd_player.enumPlayState playState
        {
            get
            {
                return this._playState;
            }

            set
            {
                this._playState=value;
                if(this.evt_playing_state_changeEvent != null)
                    this.evt_playing_state_changeEvent(value);
            }
        }

        /// <summary>
        /// Builds and starts the graph from scratch. On any exception it tears everything down and
        /// returns false. play() ignores the result, so after a failure the state is Init again and
        /// the next play() retries.
        /// </summary>
        private bool FirstPlayDvd()
        {
            bool result;
            try
            {
                int hr;
                this.pendingCmd = true;

                //initlialize Directshow interfaces
                this.CloseInterfaces();
                // CloseInterfaces runs just before this line, so a graph left from an earlier
                // attempt is released before a new one is made.
                if(!this.GetInterfaces())
                {
                    result = false;
                }
                else
                {
                    // Each setup call runs only if every call before it returned a success
                    // HRESULT. The options ask for time-code events in hours, minutes, seconds and
                    // frames, which OnDvdEvent unpacks, and keep the position when the graph is
                    // stopped. The following call sends graph notifications to this Handle as
                    // WM_DVD_EVENT.
                    hr = this.dvdCtrl.SetOption(DShowNET.Dvd.DvdOptionFlag.HmsfTimeCodeEvents, true);
                    if(hr >= 0) hr = this.dvdCtrl.SetOption(DShowNET.Dvd.DvdOptionFlag.ResetOnStop, false);

                    //Have the graph signal event via window callbacks for performance
                    if(hr >= 0) hr = this.mediaEvt.SetNotifyWindow(this.Handle, cls_dvd_player.WM_DVD_EVENT, System.IntPtr.Zero);

                    // The owner and style must be set before ResizeVideoWindow, because the
                    // position it sets is relative to the owner's client area.
                    if(hr >= 0) hr = this.videoWin.put_Owner(this.Handle);

                    if(hr >= 0) hr = this.videoWin.put_WindowStyle(cls_dvd_player.WS_CHILD | cls_dvd_player.WS_CLIPCHILDREN | cls_dvd_player.WS_CLIPSIBLINGS);

                    //Place and size video window
                    this.ResizeVideoWindow();

                    //Start Playback
                    hr = this.mediaCtrl.Run();

                    //Have the video renderer filter handle repaints
                    if(hr >= 0) hr = this.videoWin.put_MessageDrain(this.Handle);

                    // Run on the line above resets hr whatever happened before, so the message
                    // drain and PlayForwards at normal speed depend only on Run succeeding.
                    if(hr >= 0) hr = this.dvdCtrl.PlayForwards(1.0, DShowNET.Dvd.DvdCmdFlags.None, null);

                    // This runs once GetInterfaces has succeeded and no exception was thrown. It
                    // does not depend on the last hr.
                    this.playState=cls_dvd_player.enumPlayState.Playing;
                    this.pendingCmd = false;
                    result = true;
                }
            }
            catch(System.Exception ex)
            {
                this.CloseInterfaces();
                result = false;
            }

            return result;
        }

        /// <summary>
        /// Called on every Resize and once during FirstPlayDvd. It does nothing until a video
        /// window exists.
        /// </summary>
        public void ResizeVideoWindow()
        {
            if(Microsoft.VisualBasic.Information.IsNothing(this.videoWin)) return;

            System.Drawing.Rectangle rectangle;
            int i;
            // ClientRectangle always starts at 0,0, so Right and Bottom are the width and height
            // that SetWindowPosition expects. For a 640 by 480 control, the video fills 0,0 to
            // 640,480.
            rectangle = this.ClientRectangle;

            //Position video window in client rect of main application window
            i = this.videoWin.SetWindowPosition(0, 0, rectangle.Right, rectangle.Bottom);
        }

        /// <summary>
        /// Creates the DVD graph builder from its CLSID, renders the disc volume and collects the
        /// navigator, info, control, media and video-window interfaces into fields. A failing
        /// HRESULT becomes an exception through ThrowExceptionForHR, which leads to a message box,
        /// CloseInterfaces and a false result.
        /// </summary>
        private bool GetInterfaces()
        {
            object oAux;
            System.Type type = null;
            bool result;

            try
            {
                //Get type for DVD Navigator
                type = System.Type.GetTypeFromCLSID(DShowNET.Clsid.DvdGraphBuilder);
                if(Microsoft.VisualBasic.Information.IsNothing(type))
                    throw new System.NotSupportedException("DirectX (8.1 or higher) not installed?");

                //create DVD navigator
                oAux = System.Activator.CreateInstance(type);
                this.dvdGraph=((DShowNET.Dvd.IDvdGraphBuilder) oAux);
                oAux=null;

                //Render the DVD volume
                int i;
                DShowNET.Dvd.DvdRenderStatus dvdRenderStatus;
                // The volume path is passed as null, so RenderDvdVideoVolume is not pointed at a
                // specific folder.
                i = this.dvdGraph.RenderDvdVideoVolume(null, DShowNET.Dvd.DvdGraphFlags.Default, out dvdRenderStatus);
                if(i < 0)
                    System.Runtime.InteropServices.Marshal.ThrowExceptionForHR(i);
                
                System.Guid guid;
                guid=typeof(DShowNET.Dvd.IDvdInfo2).GUID;
                i=this.dvdGraph.GetDvdInterface(ref guid, out oAux);
                if(i < 0)
                    System.Runtime.InteropServices.Marshal.ThrowExceptionForHR(i);

                this.dvdInfo=((DShowNET.Dvd.IDvdInfo2) oAux);
                oAux=null;

                //Query for the interface to control DVD navigation 
                guid=typeof(DShowNET.Dvd.IDvdControl2).GUID;
                i=this.dvdGraph.GetDvdInterface(ref guid, out oAux);
                if(i < 0)
                    System.Runtime.InteropServices.Marshal.ThrowExceptionForHR(i);
                
                this.dvdCtrl=((DShowNET.Dvd.IDvdControl2) oAux);
                oAux=null;

                // The graph builder is both the IMediaControl and the IMediaEventEx. The two casts
                // below are COM interface queries on the same object, not new objects.
                i=this.dvdGraph.GetFiltergraph(out this.graphBuilder);
                if(i < 0)
                    System.Runtime.InteropServices.Marshal.ThrowExceptionForHR(i);
                

                this.mediaCtrl=((DShowNET.IMediaControl) this.graphBuilder);
                this.mediaEvt=((DShowNET.IMediaEventEx) this.graphBuilder);

                guid=typeof(DShowNET.IVideoWindow).GUID;
                i=this.dvdGraph.GetDvdInterface(ref guid, out oAux);
                if(i < 0)
                    System.Runtime.InteropServices.Marshal.ThrowExceptionForHR(i);
                

                this.videoWin=((DShowNET.IVideoWindow) oAux);
                oAux=null;

                // The result is ignored. Frame stepping is optional, and videoStep just stays null
                // when it is not supported.
                this.GetFrameStepInterface();
                result = true;
            }
            catch(System.Exception ex)
            {
                System.Windows.Forms.MessageBox.Show(this, "Could not get interfaces\r\n" + ex.Message, "DVDPlayer.NET", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Hand);
                this.CloseInterfaces();
                result = false;
            }

            return result;
        }

        /// <summary>
        /// Keeps videoStep only if CanStep with a frame count of 0 returns exactly S_OK (0). Any
        /// other code, including success codes above 0, clears it and returns false.
        /// </summary>
        private bool GetFrameStepInterface()
        {
            int i;
            this.videoStep=((DShowNET.IVideoFrameStep) this.graphBuilder);
            if(Microsoft.VisualBasic.Information.IsNothing(this.videoStep)) return false;

            i=this.videoStep.CanStep(0, null);
            if(i!=0)
            {
                this.videoStep=null;
                return false;
            }

            return true;
        }

        /// <summary>
        /// Teardown that can be called at any time, in this order: stop the graph, disconnect
        /// notifications and the video window, release the COM objects, then set the state back to
        /// Init. An exception in any step is swallowed, and the steps after it are skipped.
        /// </summary>
        public void CloseInterfaces()
        {
            try
            {
                int i;

                // ResetOnStop is turned back on before Stop, so this stop resets the navigator.
                // FirstPlayDvd had turned it off for normal stops.
                if(!Microsoft.VisualBasic.Information.IsNothing(this.dvdCtrl))
                    i=this.dvdCtrl.SetOption(DShowNET.Dvd.DvdOptionFlag.ResetOnStop, true);
                    
                    
                if(!Microsoft.VisualBasic.Information.IsNothing(this.mediaCtrl))
                {
                    i = this.mediaCtrl.Stop();
                    this.mediaCtrl=null;
                }
                
                this.playState=cls_dvd_player.enumPlayState.Stopped;
                
                if(!Microsoft.VisualBasic.Information.IsNothing(this.mediaEvt))
                {
                    // Detaching the notify window keeps the graph from posting WM_DVD_EVENT to
                    // this control after teardown.
                    i = this.mediaEvt.SetNotifyWindow(System.IntPtr.Zero, cls_dvd_player.WM_DVD_EVENT, System.IntPtr.Zero);
                    this.mediaEvt=null;
                }

                if(!Microsoft.VisualBasic.Information.IsNothing(this.videoWin))
                {
                    // The window is hidden, its message drain is cleared, and its owner is cleared
                    // before the reference is dropped. This keeps the renderer from drawing into,
                    // or sending messages to, this control afterwards.
                    i = this.videoWin.put_Visible(0);

                    //Stop drawing video
                    i = this.videoWin.put_MessageDrain(new System.IntPtr(0));

                    //Detach window events
                    i = this.videoWin.put_Owner(new System.IntPtr(0));
                    this.videoWin=null;
                }
                
                this.videoStep = null;
                
                if(!Microsoft.VisualBasic.Information.IsNothing(this.cmdOption.dvdCmd))
                {
                    System.Runtime.InteropServices.Marshal.ReleaseComObject(this.cmdOption.dvdCmd);
                    this.cmdOption.dvdCmd=null;
                }

                this.pendingCmd = false;

                if(!Microsoft.VisualBasic.Information.IsNothing(this.graphBuilder))
                {
                    System.Runtime.InteropServices.Marshal.ReleaseComObject(this.graphBuilder);
                    this.graphBuilder=null;
                }

                this.dvdCtrl=null;

                if(!Microsoft.VisualBasic.Information.IsNothing(this.dvdInfo))
                {
                    System.Runtime.InteropServices.Marshal.ReleaseComObject(this.dvdInfo);
                    this.dvdInfo=null;
                }

                if(!Microsoft.VisualBasic.Information.IsNothing(this.dvdGraph))
                {
                    System.Runtime.InteropServices.Marshal.ReleaseComObject(this.dvdGraph);
                    this.dvdGraph=null;
                }

                // Init makes the next play() call FirstPlayDvd and build a new graph.
                this.playState=cls_dvd_player.enumPlayState.Init;
            }
            catch(System.Exception ex)
            {
            }
        }

        /// <summary>
        /// Shows the disc's root menu only while Playing. Flush drops queued navigation, and Block
        /// waits for the command to start.
        /// </summary>
        public void show_root_menu()
        {
            int i;

            //Used only for simple computer navigation
            if((this.playState != ValreRia.cls_dvd_player.enumPlayState.Playing) | Microsoft.VisualBasic.Information.IsNothing(this.dvdCtrl))
                return;

            
            i = this.dvdCtrl.ShowMenu(DShowNET.Dvd.DvdMenuID.Root, DShowNET.Dvd.DvdCmdFlags.Flush | DShowNET.Dvd.DvdCmdFlags.Block, null);
        }

        /// <summary>
        /// Same rules as show_root_menu, but shows the title menu.
        /// </summary>
        public void show_title_menu()
        {
            int i;

            //Used only for simple computer navigation
            if((this.playState != ValreRia.cls_dvd_player.enumPlayState.Playing) || Microsoft.VisualBasic.Information.IsNothing(this.dvdCtrl))
                return;
            
            i = this.dvdCtrl.ShowMenu(DShowNET.Dvd.DvdMenuID.Title, DShowNET.Dvd.DvdCmdFlags.Flush | DShowNET.Dvd.DvdCmdFlags.Block, null);
        }


        #endregion    
        #region Fonctions privées

        /// <summary>
        /// Refreshes the public status strings from currnTime, currnTitle, currnChapter and the
        /// navigator, then raises evt_information_has_change. OnDvdEvent calls it on each time,
        /// chapter, title or domain event, so it runs many times per second of playback.
        /// </summary>
        public void UpdateFrameCaption()
        {
            System.DateTime dm_DateRestant;
            System.DateTime dm_DateDurée;
            int i;
            int j;

            this.dvdInfo.GetNumberOfChapters(this.currnTitle, out this.chapter_count);

            this.dvdInfo.GetTotalTitleTime(out this.TotalTitleTime, out j);

            // Both times are placed on the same date, 1 January of year 1, so DateDiff in seconds
            // gives total minus elapsed. For example, elapsed 0:10:00 and total 1:30:00 give 4800.
            dm_DateRestant = new System.DateTime(1, 1, 1,this.currnTime.bHours,this.currnTime.bMinutes,this.currnTime.bSeconds);
            dm_DateDurée = new System.DateTime(1, 1, 1, this.TotalTitleTime.bHours, this.TotalTitleTime.bMinutes, this.TotalTitleTime.bSeconds);
            i=checked((int) Microsoft.VisualBasic.DateAndTime.DateDiff(Microsoft.VisualBasic.DateInterval.Second, dm_DateRestant, dm_DateDurée, Microsoft.VisualBasic.FirstDayOfWeek.Sunday, Microsoft.VisualBasic.FirstWeekOfYear.Jan1));

            this.current_chapitre = Microsoft.VisualBasic.CompilerServices.Conversions.ToString(this.currnChapter) + "/" + Microsoft.VisualBasic.CompilerServices.Conversions.ToString(this.chapter_count);
            this.remaining_time= DomotixTools.cls_tools.second_to_time(i,true,true);
            // Plain arithmetic in seconds. For example, 1:30:00 gives 1 × 3600 + 30 × 60 + 0 =
            // 5400.
            this.duration=DomotixTools.cls_tools.second_to_time(this.TotalTitleTime.bHours * 3600 + this.TotalTitleTime.bMinutes * 60 + this.TotalTitleTime.bSeconds,false,true);
            this.elapsed_time=DomotixTools.cls_tools.second_to_time(this.currnTime.bHours * 3600 + this.currnTime.bMinutes * 60 + this.currnTime.bSeconds,false,true);
            // get_title_number queries the navigator title by title, so building this string costs
            // up to 255 more navigator calls.
            this.current_title=Microsoft.VisualBasic.CompilerServices.Conversions.ToString(this.currnTitle) + "/" + Microsoft.VisualBasic.CompilerServices.Conversions.ToString(this.get_title_number());

            if(this.evt_information_has_changeEvent!=null)
                this.evt_information_has_changeEvent();
        }
        
        /// <summary>
        /// Drains the graph's event queue. It reads events with a timeout of 0 and stops when
        /// GetEvent fails (queue empty) or when FreeEventParams returns anything other than 0. Each
        /// event that is read has its parameters freed before the next read.
        /// </summary>
        private void OnDvdEvent()
        {
            DShowNET.DsEvCode code;
            int hr;
            int param1 = 0;
            int param2 = 0;
            hr = 0;
        
            do 
            {
                hr = this.mediaEvt.GetEvent(out code, out param1, out param2, 0);

                if(hr < 0)
                    return;

                //le segment suivant sert à intégrer le déroulement du dvd  dans une GUI externe
                switch (code) 
                {
                    case DShowNET.DsEvCode.DvdCurrentHmsfTime :
                        byte[] myIntBytes;
                        // param1 packs the time code one field per byte. BitConverter takes the
                        // machine's byte order, low byte first on little-endian machines. For
                        // example, 0x0A1E0501 gives hours 1, minutes 5, seconds 30 and frame 10.
                        myIntBytes = System.BitConverter.GetBytes(param1);
                        this.currnTime.bHours=myIntBytes[0];
                        this.currnTime.bMinutes=myIntBytes[1];
                        this.currnTime.bSeconds=myIntBytes[2];
                        this.currnTime.bFrames=myIntBytes[3];
                        this.UpdateFrameCaption();
                        break;
                    
                    case DShowNET.DsEvCode.DvdChaptStart :
                        this.currnChapter=param1;
                        this.UpdateFrameCaption();
                        break;
                    
                    case DShowNET.DsEvCode.DvdTitleChange :
                        this.currnTitle=param1;
                        this.UpdateFrameCaption();
                        break;
                    
                    case DShowNET.DsEvCode.DvdDomChange :
                        this.currnDomain=(DShowNET.Dvd.DvdDomain) param1;
                        this.UpdateFrameCaption();
                        break;
                    
                    case DShowNET.DsEvCode.DvdCmdStart :
                        if(this.pendingCmd)
                            System.Diagnostics.Trace.WriteLine("  DvdCmdStart with pending");
                        
                        break;
                    
                    case DShowNET.DsEvCode.DvdCmdEnd :
                    break;

                    case DShowNET.DsEvCode.DvdStillOn :
                        // A param1 of 0 marks a still that lasts until the user picks a button, so
                        // the mode becomes Buttons. Any other value marks a timed still, which
                        // play() can release with StillOff.
                        if(param1==0)this.menuMode=cls_dvd_player.enumMenuMode.Buttons; else this.menuMode=cls_dvd_player.enumMenuMode.Still;
                        break;
                    
                    case DShowNET.DsEvCode.DvdStillOff :
                        // Only a Still mode is cleared here. A Buttons mode stays, so hovering
                        // still works.
                        if(this.menuMode==cls_dvd_player.enumMenuMode.Still) this.menuMode=cls_dvd_player.enumMenuMode.No;
                        break;
                    
                    case DShowNET.DsEvCode.DvdButtonChange :
                        // The new button count is in param1. With zero or fewer buttons, there is
                        // nothing to highlight.
                        if(param1 <= 0) this.menuMode=cls_dvd_player.enumMenuMode.No; else this.menuMode=cls_dvd_player.enumMenuMode.Buttons;
                        break;
                    
                    case DShowNET.DsEvCode.DvdNoFpPgc :
                        // Starts title 1 directly when the navigator reports DvdNoFpPgc for the
                        // disc.
                        if(!Microsoft.VisualBasic.Information.IsNothing(this.dvdCtrl))
                            hr = this.dvdCtrl.PlayTitle(1, DShowNET.Dvd.DvdCmdFlags.None, null);
                        break;
                    
                    case DShowNET.DsEvCode.DvdDiscEjected :
                        // stop() will also set the state to Stopped when there is no active
                        // playback, so subscribers always see Stopped after an eject.
                        this.stop();
                        break;
                }
            
                hr = this.mediaEvt.FreeEventParams(code, param1, param2);
            } while(hr==0);
        }


        /// <summary>
        /// Seeks 30 seconds before currnTime, with frames left at 0. Any exception is swallowed,
        /// and then no seek happens. For example, going back 30 seconds from 0:00:20 would fall
        /// before DateTime.MinValue and throw, while 1:00:10 goes to 0:59:40.
        /// </summary>
        public void backward_30_secondes()
        {
            DShowNET.Dvd.DvdTimeCode DvdT;
            System.DateTime dm_DateTemps;

            //permet de reculer le temps de lecture de 30 sec dans le film

            dm_DateTemps = new System.DateTime(1,1,1,this.currnTime.bHours,this.currnTime.bMinutes,this.currnTime.bSeconds);
            try
            {
                //recule de 30 sec
                dm_DateTemps=dm_DateTemps.AddSeconds(-30);

                DvdT= new DShowNET.Dvd.DvdTimeCode();

                DvdT.bHours=checked((byte) dm_DateTemps.Hour);
                DvdT.bMinutes=checked((byte) dm_DateTemps.Minute);
                DvdT.bSeconds=checked((byte) dm_DateTemps.Second);

                // The call's HRESULT is not checked. The new position shows up later through
                // DvdCurrentHmsfTime events.
                this.dvdCtrl.PlayAtTime(ref DvdT, DShowNET.Dvd.DvdCmdFlags.None, this.cmdOption);
            }
            catch(System.Exception ex)
            {
                
            }
        }

        /// <summary>
        /// Seeks 30 seconds after currnTime, and does nothing when no graph exists. Unlike the
        /// backward seek, exceptions here reach the caller. For example, 0:59:45 becomes 1:00:15.
        /// </summary>
        public void forward_30_secondes()
        {
            DShowNET.Dvd.DvdTimeCode DvdT;
            System.DateTime dm_DateTemps;

            //permet d'avancer le temps de lecture de 30 sec dans le film
            if(Microsoft.VisualBasic.Information.IsNothing(this.dvdCtrl))
                return;

            dm_DateTemps=new System.DateTime(1,1,1,this.currnTime.bHours,this.currnTime.bMinutes,this.currnTime.bSeconds);

            dm_DateTemps=dm_DateTemps.AddSeconds(30);

            DvdT= new DShowNET.Dvd.DvdTimeCode();

            DvdT.bHours=checked((byte) dm_DateTemps.Hour);
            DvdT.bMinutes=checked((byte) dm_DateTemps.Minute);
            DvdT.bSeconds=checked((byte) dm_DateTemps.Second);

            this.dvdCtrl.PlayAtTime(ref DvdT, DShowNET.Dvd.DvdCmdFlags.None, this.cmdOption);
        }

        public void next_chapter()
        {
            //permet d'avancer au chapitre suivant du dvd
            if(Microsoft.VisualBasic.Information.IsNothing(this.dvdCtrl))
                return;
            // SendEvt asks the navigator to report command progress as DVD events, which
            // OnDvdEvent receives as DvdCmdStart and DvdCmdEnd.
            this.dvdCtrl.PlayNextChapter(DShowNET.Dvd.DvdCmdFlags.SendEvt, this.cmdOption);
        }

        public void previous_chapter()
        {
            //permet de retourner au chapitre précédent du dvd
            if(Microsoft.VisualBasic.Information.IsNothing(this.dvdCtrl))
                return;
            this.dvdCtrl.PlayPrevChapter(DShowNET.Dvd.DvdCmdFlags.SendEvt, this.cmdOption);
        }


        /// <summary>
        /// Counts titles by asking for the chapter count of titles 1, 2, 3 and so on. The first
        /// title that reports 0 chapters ends the count. For example, if title 4 reports 0, the
        /// method returns 3. If all 255 titles report chapters, it returns 0.
        /// </summary>
        public short get_title_number ()
        {
            //cette fonction permet de recupérer le nombre de film sur un dvd

            int T=1;
            int L=0;

            do
            {
                this.dvdInfo.GetNumberOfChapters(T, out L);

                // An HRESULT failure from GetNumberOfChapters is not checked. Only the value
                // placed in L decides the outcome.
                if(L==0)
                    return checked((short) (T - 1));

                checked{T+=1;}
            }
            while(T <= 255);
            return 0;
        }

        #endregion
        #region Fonctions supplémentaires

        /// <summary>
        /// Menu state tracked from DVD events. No means nothing to select, Buttons means
        /// highlightable buttons, and Still means a timed still frame.
        /// </summary>
        private enum enumMenuMode
        {
            No,
            Buttons,
            Still
        }

        /// <summary>
        /// Init means there is no graph, and the next play() builds one. The other states follow
        /// the media-control calls that succeeded.
        /// </summary>
        public enum enumPlayState
        {
            Init,
            Playing,
            Paused,
            Stopped
        }

        


        #endregion
        #region Delegues

        /// <summary>
        /// Takes no arguments. Handlers read the public status fields, which were just refreshed.
        /// </summary>
        public delegate void evt_information_has_changeEventHandler();

        public delegate void evt_mouse_downEventHandler(object sender, System.Windows.Forms.MouseEventArgs e);

        public delegate void evt_mouse_moveEventHandler(object sender, System.Windows.Forms.MouseEventArgs e);

        /// <summary>
        /// Receives the value just assigned to playState.
        /// </summary>
        public delegate void evt_playing_state_changeEventHandler(ValreRia.cls_dvd_player.enumPlayState e_state);

        public delegate void evt_wnd_procEventHandler(ref System.Windows.Forms.Message m);

        #endregion
    }
}
