/*
 * Carry the data of the device events: each constructor copies its arguments into properties with
 * private setters, so handlers can read them but not change them. Each type identifies the device
 * by its MAC text.
 */
namespace CommLibrary2
{
  public partial class GenericComm
  {
    public class NewPortEventArgs
    {
      public string MAC { get; private set; }
      public string Owner { get; private set; }
      public string Device { get; private set; }

      /// <summary>
      /// Prop is stored as Owner and Dev as Device.
      /// </summary>
      public NewPortEventArgs(string IndirizzoMAC, string Prop, string Dev)
      {
        MAC = IndirizzoMAC;
        Owner = Prop;
        Device = Dev;
      }
    }

    //############################################################################################
    public class NewIPEventArgs
    {
      public string MAC { get; private set; }
      public string IP { get; private set; }

      public NewIPEventArgs(string MACaddress, string IPaddress)
      {
        MAC = MACaddress;
        IP = IPaddress;
      }
    }

    //#############################################################################################
    public class NewSubnetMaskEventArgs
    {
      public string MAC { get; private set; }
      public string SubnetMask { get; private set; }

      public NewSubnetMaskEventArgs(string MACaddress, string SubnetMask1)
      {
        MAC = MACaddress;
        SubnetMask = SubnetMask1;
      }
    }

    //#############################################################################################
    public class NewGatewayIPEventArgs
    {
      public string MAC { get; private set; }
      public string GatewayIP { get; private set; }

      public NewGatewayIPEventArgs(string MACaddress, string GatewayIP1)
      {
        MAC = MACaddress;
        GatewayIP = GatewayIP1;
      }
    }

    //#############################################################################################
    public class NewPortNumberEventArgs
    {
      public string MAC { get; private set; }
      /// <summary>
      /// Kept as text, so no parsing or range check happens here.
      /// </summary>
      public string Port { get; private set; }

      public NewPortNumberEventArgs(string MACaddress, string PortNumber)
      {
        MAC = MACaddress;
        Port = PortNumber;
      }
    }
    //#############################################################################################
    public class NewErrorEventArgs
    {
      public string MAC { get; private set; }
      public string Descr { get; private set; }
      public int Code { get; private set; }
      /// <summary>
      /// Built by RaiseNewError in LanvotroNetPort with the MAC, the error text and its numeric
      /// code.
      /// </summary>
      public NewErrorEventArgs(string MACaddress, string Error, int ErrCode)
      {
        MAC = MACaddress;
        Descr = Error;
        Code = ErrCode;
      }
    }
  }
}
