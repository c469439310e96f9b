namespace BelnoVex
{
  /// <summary>
  /// The other half of X10CM15PROController: the ActiveHome object that drives the CM15PRO, made on
  /// first use, with the traffic it reports handed to OnRecvAction.
  /// </summary>
  public partial class X10CM15PROController
  {
    private ActiveHomeScriptLib.ActiveHome ActiveHomeObj
    {
      get
      {
        if (_ActiveHomeObj == null)
        {
          _ActiveHomeObj = new ActiveHomeScriptLib.ActiveHome();
          _ActiveHomeObj.RecvAction += OnRecvAction;
        }
        return _ActiveHomeObj;
      }
    }
  }
}
