/*
 * Wraps one X10 device, named by a house code and unit number, and turns on, off, brighter, dimmer
 * and set-level actions into ControlDevice calls on the assigned IX10Controller. Each action does
 * nothing while no controller is assigned, but GetState calls it directly. The step methods read
 * level to choose commands but never write it, so callers keep it current through the level
 * property.
 */
using System.Net.Sockets;

namespace BelnoVex
{
    public class X10Application
    {
      /// <summary>
      /// Percentage moved by one Increase or Decrease step.
      /// </summary>
      const int kDimStep = 25;
		
      public int deviceCode;
      public HouseCode houseCode;
		  protected IX10Controller x10Controller;
		
		  private int _level;				
		
		  /// <summary>
		  /// The setter raises OnLevelChanged on every assignment, even when the value is
		  /// unchanged.
		  /// </summary>
		  public int level
		  {
		    get { return _level; }
  			set
			  {
		      _level = value;
          // Fire an event
          if (OnLevelChanged != null) this.OnLevelChanged(_level);
        }
		  }
		
      public delegate void LightLevelChangedHandler(int Level);
      public event LightLevelChangedHandler OnLevelChanged;
		
      public X10Application(IX10Controller controller, HouseCode ehouseCode, int code) 
      {
		    x10Controller = controller;	
        deviceCode = code;
        houseCode = ehouseCode;
      }

      public int DeviceCode
		  {
			  set { deviceCode = value; }
			  get { return deviceCode; }
		  }
		
		  public IX10Controller Controller
		  {
			  get { return x10Controller; }
			  set { x10Controller = value; }
		  }
		
      public virtual void On()
      {
	      if (x10Controller != null)
   	    {
          // Hack X10CM11A must turn off light before setting light level
          if ((level > 0) && (level < 100))
          {
            x10Controller.ControlDevice(houseCode, deviceCode, Function.Off, 0);
          }
            
          x10Controller.ControlDevice(houseCode, deviceCode, Function.On, 0);
	      }
      }

      public bool GetState()
      {
        return x10Controller.GetState(houseCode, deviceCode);
      }

      public virtual void Off()
      {
	      if (x10Controller != null)
        {
          x10Controller.ControlDevice(houseCode, deviceCode, Function.Off, 0);
		    }
      }

      public virtual void Increase()
      {
        if (x10Controller != null)
        {
          // X10CM11A of course behaves different when light level is currently 0
          if (level == 0)
          {
            // Turn light on, dim and set to 25%
            x10Controller.ControlDevice(houseCode, deviceCode, Function.On, 0);
            x10Controller.ControlDevice(houseCode, deviceCode, Function.Dim, 75);
          }
          else
          {
            // level is between 1 and 100 percent, just brighten
            x10Controller.ControlDevice(houseCode, deviceCode, Function.Bright, kDimStep);
          }
        }
      }
		
      public virtual void Decrease()
      {
		    if (x10Controller != null)
        {
		      // With level 40, 40 - 25 = 15 is above zero, so it dims by 25; at level 25 or below
		      // it sends Off rather than dimming to zero.
		      if ((level - kDimStep) > 0)
        	    x10Controller.ControlDevice(houseCode, deviceCode, Function.Dim, kDimStep);
		      else
			      x10Controller.ControlDevice(houseCode, deviceCode, Function.Off, 0);
		    }
      }
	  
	    public virtual void SetLevel(int elevel)
	    {
		    if (x10Controller != null)
		    {
		      // Out-of-range requests are clamped to 0..100 first.
		      if (elevel < 0) elevel = 0;
		      if (elevel > 100) elevel = 100;
			  
			    // Switching on first makes the Dim amount count down from full, so elevel 60 sends
			    // Dim 40 and elevel 100 sends Dim 0.
			    x10Controller.ControlDevice(houseCode, deviceCode, Function.On, 0);
			    x10Controller.ControlDevice(houseCode, deviceCode, Function.Dim, 100 - elevel);
		    }
	    }
	}
}
