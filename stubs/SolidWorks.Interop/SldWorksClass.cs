// Stand-in for SolidWorks itself (the application behind SldWorks): created by New SldWorksClass
// or found as the running object "SldWorks.Application".
using System;
using System.Runtime.InteropServices;

namespace SolidWorks.Interop.sldworks
{
    [ProgId("SldWorks.Application")]
    public partial class SldWorksClass
    {
    }
}
