// Stand-in for SolidWorks.Interop.swpublished: the interface that SolidWorks calls on an add-in it loads.
namespace SolidWorks.Interop.swpublished
{
    public interface ISwAddin
    {
        bool ConnectToSW(object ThisSW, int Cookie);
        bool DisconnectFromSW();
    }
}
