namespace PivotCubeXLib
{
    using System;
    using System.Runtime.InteropServices;
    using System.Runtime.InteropServices.ComTypes;

    /// <summary>
    /// The order of members sets their values, 0 to 3, which must match the control's border
    /// styles.
    /// </summary>
    [Guid("0B59CCC9-A496-439D-B8A7-F346F87ED67B")]
    public enum TxActiveFormBorderStyle
    {
        afbNone,
        afbSingle,
        afbSunken,
        afbRaised,
        /// <summary>
        /// Name the cube control code uses for no border.
        /// </summary>
        bsNone = afbNone
    }
}
