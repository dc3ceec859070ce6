/*
 * Mouse buttons as COM constants: left 0, right 1, middle 2.
 */
using System;
using System.Runtime.InteropServices;

namespace PivotChartLib
{
  [ Guid ( "91C03166-731C-4710-BE23-437BEDE8D960" ) ]
  public enum TxMouseButton
  {
    mbLeft = 0,
    mbRight = 1,
    mbMiddle = 2
  }
}
