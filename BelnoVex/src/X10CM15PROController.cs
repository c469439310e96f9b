/*
 * Drives a CM15PRO through an ActiveHome script object, sending each command as a sendplc action
 * with lowercase text. Unlike the CM11A controller, it does not raise CommandReceived when it
 * sends. Instead, OnRecvAction receives incoming ActiveHome actions and maps on, off, dim and
 * bright into CommandReceived with the same number-as-text encoding. GetState always returns true
 * and the three group methods are empty.
 */
using System;
using System.Net.Sockets;

namespace BelnoVex
{
  public partial class X10CM15PROController : IX10Controller
  {
    #region IX10Controller Members

    private CommandeReceivedHandler mCommandReceived;

    public bool ControlDevice(HouseCode houseCode, int deviceCode, Function deviceCommand, int lightLevel)
    {
      string device = houseCode.ToString() + deviceCode.ToString();
      string command = "";
      string parameter = "";
      switch (deviceCommand)
      {
        case Function.On:
          command = "on";
          break;
        case Function.Off:
          command = "off";
          break;
        case Function.Bright:
          command = "bright";
          parameter = lightLevel.ToString();
          break;
        case Function.Dim:
          command = "dim";
          parameter = lightLevel.ToString();
          break;
      }
      // Device, command and amount are separated by spaces, such as "A3 dim 40"; on and off leave
      // a trailing space, and functions outside the four cases send the device followed by two
      // spaces.
      this.ActiveHomeObj.SendAction("sendplc", device + " " + command + " " + parameter, "", "");  
      return true;
    }

    public bool GetState(HouseCode houseCode, int deviceCode)
    {
      return true;
    }

    public void TurnAllUnitsOff(HouseCode houseCode)
    {
    }

    public void TurnAllLampsOn(HouseCode houseCode)
    {
    }

    public void TurnAllLampsOff(HouseCode houseCode)
    {
    }

    public ControllerType Controller
    {
      get
      {
        return ControllerType.CM15PRO;
      }
    }

    public void OnRecvAction(object bszAction, object bszParm1, object bszParm2, object bszParm3, object bszParm4, object bszParm5, object bszReserved)
    {
      if (this.mCommandReceived != null)
      {
        // Parm1 is the device address, passed on unchanged; Parm2 is the command, lowercased so
        // case does not matter; Parm3 is the amount.
        string Cmd=bszParm2.ToString().ToLower();
        switch (Cmd)
        {
          case "on":
            this.mCommandReceived(bszParm1.ToString(), "100");
            break;
          case "off":
            this.mCommandReceived(bszParm1.ToString(), "0");
            break;
          case "dim":
            // Dim is reported as minus the amount, so dim 30 gives "-30", while bright passes
            // the amount unchanged. A non-numeric amount makes Convert.ToInt32 throw, and nothing
            // here catches it.
            int level = -Convert.ToInt32(bszParm3.ToString());
            this.mCommandReceived(bszParm1.ToString(), level.ToString());
            break;
          case "bright":
            this.mCommandReceived(bszParm1.ToString(), bszParm3.ToString());
            break;
          // Any other command is ignored and raises nothing.
          default:
            break;
        }

      }
    }

    public event CommandeReceivedHandler CommandReceived
    {
      add { mCommandReceived += value; }
      remove { mCommandReceived -= value; }
    }

    #endregion
    
    /// <summary>
		/// Interface to the X10 CM15PRO
		/// </summary>
    public X10CM15PROController()
    {
      // Starts with no subscribers; the CommandReceived add and remove accessors combine handlers
      // into this field.
      mCommandReceived = null;
    }
    
    private ActiveHomeScriptLib.ActiveHome _ActiveHomeObj;
  }
}
