using System;
using System.Net.Sockets;

namespace BelnoVex
{
  /// <summary>
  /// This enum represents the LMx12 “house codes.”
  /// </summary>
  [Flags()]
  public enum HouseCode
  {
	    /// <summary>
	    /// The shown controllers send the letter name, not the number. The values are not in letter
	    /// order, so keep each one as it is.
	    /// </summary>
	    A = 96,
  	  B = 224,
  	  C = 32,
	    D = 160,
	    E = 16,
	    F = 144,
	    G = 80,
	    H = 208,
	    I = 112,
	    J = 240,
	    K = 48,
  	  L = 176,
	    M = 0,
  	  N = 128,
	    O = 64,
	    P = 192,
  }

  /// <summary>
  /// This enum represents the LMx12 commands (“functions”) available.
  /// </summary>
  [Flags()]
  public enum Function
  {
    // Following are accepted by both LM12 and LM14
    AllUnitsOff = 0,
    /// <summary>
    /// These values run 0 to 15 in a fixed order; keep the order when adding or changing entries.
    /// </summary>
    AllLightsOn = 1,
    On = 2,
    Off = 3,
    Dim = 4,
    Bright = 5,
    AllLightsOff = 6,
      
    // Following are not accepted by LM12, but will be accepted by LM14
    ExtendedCode = 7,
    HailRequest = 8,
    HailAcknowledge = 9,
    PresetDim1 = 10,
    PresetDim2 = 11,
    ExtededDataTransfer = 12,
    StatusOn = 13,
    StatusOff = 14,
    StatusRequest = 15
  }

	public enum ControllerType
	{
	  // Began with X10CM11A
		CM11A = 0,
		CM17A = 1,
		CM15PRO = 2
	}

  /// <summary>
  /// Device is the house letter followed by the unit number, such as "A3". Command is a number as
  /// text: "100" means on and "0" means off. A dim is minus the amount, a brighten the amount.
  /// </summary>
  public delegate void CommandeReceivedHandler(string Device, string Command);

	public interface IX10Controller
	{
		/// <summary>
		/// Sends X10 instructions to an appliance.
		/// </summary>
		/// <param name="HouseCode">House code of the device</param>
		/// <param name="DeviceCode">The unit code of the device to control.</param>
		/// <param name="DeviceCommand">The command to send to the appliance.</param>
		/// <param name="LightLevel">The light level to use when dimming (range 1-100)</param>
		/// <returns>True on success, false otherwise.</returns>
		bool ControlDevice(HouseCode houseCode, int deviceCode, Function deviceCommand, int lightLevel);

    /// <summary>
    /// Gets the state of the requested device
    /// </summary>
    /// <param name="HouseCode">House code of the devices</param>
    /// <param name="DeviceCode">The unit code of the device to query.</param>
    /// <returns>true if the device is on, false otherwise.</returns>
    bool GetState(HouseCode houseCode, int deviceCode);
    
    /// <summary>
		/// Turns all units off.
		/// </summary>
		/// <param name="HouseCode">House code of the devices</param>
		void TurnAllUnitsOff(HouseCode houseCode);

		/// <summary>
		/// Turns on all lamp modules.
		/// </summary>
		/// <param name="HouseCode">House code of the lamps</param>
		void TurnAllLampsOn(HouseCode houseCode);

		/// <summary>
		/// Turns off all lamp modules.
		/// </summary>
		/// <param name="HouseCode">House code of the lamps</param>
		void TurnAllLampsOff(HouseCode houseCode);

		/// <summary>
		/// Returns the type of the controller.
		/// </summary>
		ControllerType Controller{ get; }

		/// <summary>
		/// Received new command
		/// </summary>
    event CommandeReceivedHandler CommandReceived;		
	}
}
