namespace PTClockOCX {
    using System;
    using System.Runtime.InteropServices;
    
    
    /// <summary>
    ///Supports a value of the PTClockOCX.Mode enumeration.
    ///</summary>
    ///<remarks>
    ///<para><b>Constant Values</b></para>
    ///<table>
    ///<tr>        <td>Enumeration Name</td>        <td>Value</td></tr>
    ///<tr>        <td>posClock</td>        <td>0</td></tr>
    ///<tr>        <td>posQuad</td>        <td>1</td></tr>
    ///<tr>        <td>posAngle</td>        <td>2</td></tr>
    ///<tr>        <td>posRads</td>        <td>3</td></tr>
    ///</table>
    ///</remarks>
    [Guid("7A1CE180-1EB7-40A3-8522-FA0D27BE32E9")]
    public enum Mode {
        
        /// <summary>
        /// Position display modes. The numeric values cross the COM boundary, so reordering or
        /// renumbering the members changes meaning for existing callers.
        /// </summary>
        posClock = 0,
        
        posQuad = 1,
        
        posAngle = 2,
        
        posRads = 3,
    }
}
