/*
 * Border styles for COM use, ranging from none (0) through single and sunken to raised (3).
 */
using System;
using System.Runtime.InteropServices;

namespace PivotChartLib
{
  [ Guid ( "2F984E40-0904-492E-AE01-AB7FBB5BF240" ) ]
  public enum TxActiveFormBorderStyle
  {
    afbNone = 0,
    afbSingle = 1,
    afbSunken = 2,
    afbRaised = 3
  }
}
