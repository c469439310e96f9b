/*
 * Drives a CM11A through a DwellNet.Cm11 opened on the given serial port and reports device
 * activity through CommandReceived as text: 100 for on, 0 for off, the percent for brighten and
 * minus the percent for dim. Four handlers forward events from the Cm11 and discard any exception
 * a subscriber throws. ControlDevice sends a text command, blocks until the Cm11 is idle, then
 * raises CommandReceived itself with the same encoding. GetState always returns true and the three
 * group methods do nothing.
 */
using System;
using System.Net.Sockets;

namespace BelnoVex
{
	/// <summary>
  /// Interface to the X10 CM11A
  /// </summary>
	public class X10CM11Controller : IX10Controller
	{
    /// <summary>
    /// Interface to the X10 CM11A device
    /// </summary>
    private DwellNet.Cm11 cm11;

    private CommandeReceivedHandler mCommandReceived;

    public X10CM11Controller(string comPort)
    {
      cm11 = new DwellNet.Cm11();
      cm11.Open(comPort);
      cm11.OnReceived += new DwellNet.Cm11DeviceNotificationEventDelegate(cm11_OnReceived);
      cm11.OffReceived += new DwellNet.Cm11DeviceNotificationEventDelegate(cm11_OffReceived);
      cm11.DimReceived += new DwellNet.Cm11BrightenOrDimNotificationEventDelegate(cm11_DimReceived);
      cm11.BrightenReceived += new DwellNet.Cm11BrightenOrDimNotificationEventDelegate(cm11_BrightenReceived);
    }

    void cm11_BrightenReceived(string address, int percent)
    {
      if (mCommandReceived != null)
      {
        try
        {
          // A brighten by 20 is reported as "20"; subscriber exceptions are swallowed so they
          // never travel back into the Cm11 event code.
          this.mCommandReceived(address, percent.ToString());
        }
        catch (Exception)
        {
        }
      }
    }

    void cm11_DimReceived(string address, int percent)
    {
      if (mCommandReceived != null)
      {
        try
        {
          // A dim by 30 is reported as "-30".
          this.mCommandReceived(address, (-percent).ToString());
        }
        catch (Exception)
        {
        }
      }
    }

    void cm11_OffReceived(string address)
    {
      if (mCommandReceived != null)
      {
        try
        {
          this.mCommandReceived(address, 0.ToString());
        }
        catch (Exception)
        {
        }
      }
    }

    void cm11_OnReceived(string address)
    {
      if (mCommandReceived != null)
      {
        try
        {
          this.mCommandReceived(address, 100.ToString());
        }
        catch (Exception)
        {
        }
      }
    }

		#region IX10Controller Members

    public bool ControlDevice(HouseCode houseCode, int deviceCode, Function deviceCommand, int lightLevel)
    {
      // The enum name and unit number are joined, so HouseCode.A with unit 3 gives "A3".
      string device = houseCode.ToString() + deviceCode.ToString();
      string command = "";
      string parameter = "";
      switch(deviceCommand)
      {
        case Function.On:
          command = "On";
          break;
        case Function.Off:
          command = "Off";
          break;
        case Function.Bright:
          command = "Brighten";
          // The amount follows the command with no space, so a dim by 40 is sent as "A3 Dim40".
          parameter = "" + lightLevel;
          break;
        case Function.Dim:
          command = "Dim";
          parameter = "" + lightLevel;
          break;
      }
      // Functions outside the four cases leave command empty, so only the device and a space are
      // sent.
      cm11.Execute(device + " " + command + parameter);
      // The caller is blocked until the Cm11 reports idle, and only then is the event raised.
      cm11.WaitUntilIdle();

      // Fake up what the notification from the CM11A would normally tell us
      if (this.mCommandReceived != null)
      {
        switch(deviceCommand)
        {
          case Function.On:
            command = 100.ToString();
            break;
          case Function.Off:
            command = 0.ToString();
            break;
          case Function.Bright:
            command = lightLevel.ToString();
            break;
          case Function.Dim:
            command = (-lightLevel).ToString();
            break;
        }
        // Unlike the forwarding handlers, this call has no try/catch, so a subscriber's exception
        // reaches the caller of ControlDevice; for other functions command is still empty here.
        this.mCommandReceived(device, command);
      }

		  // Returns true whatever happened on the line.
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
				return ControllerType.CM11A;
			}
		}
    public event CommandeReceivedHandler CommandReceived
    {
      add { mCommandReceived += value; }
      remove { mCommandReceived -= value; }
    }

		#endregion
	}
}
