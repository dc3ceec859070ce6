/*
 * Print scaling modes as COM constants: none, proportional and print to fit.
 */
using System;
using System.Runtime.InteropServices;

namespace PivotChartLib
{
  [ Guid ( "6B15552D-F223-4671-8D3E-B0FB68E6BFCD" ) ]
  public enum TxPrintScale
  {
    poNone = 0,
    poProportional = 1,
    poPrintToFit = 2
  }

}
