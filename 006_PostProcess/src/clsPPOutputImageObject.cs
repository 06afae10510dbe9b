using System.Drawing;

/// <summary>
/// This object will be put into the OutputQueue
/// </summary>
public class clsPPOutputImageObject
{
    // the output image
    public clsBMP m_output;
    /// <summary>
    /// Part of m_output that is cut out and resized to m_destwidth before saving.
    /// </summary>
    public System.Drawing.Rectangle m_region;
    public int m_destwidth;
    public int m_filenumber;
    /// <summary>
    /// Begin and end distances are held here as int mm, while clsPPConfigParams keeps them as
    /// float.
    /// </summary>
    public int m_distMMbegin;
    public int m_distMMend;
    public bool m_sharpen;
    public string m_path;
    /// <summary>
    /// JPEG quality from 0 to 100, passed on when the image is saved.
    /// </summary>
    public int m_compression;


    /// <summary>
    /// constructor of the clsPPOutputImageObject
    /// </summary>
    /// <param name="output">the output image of the PostProcess</param>
    /// <param name="region">the region (rectangle) of the output image to be safed</param>
    /// <param name="destwidth">the width of the output image after resizing</param>
    /// <param name="filenumber">number of ScanSurf Image</param>
    /// <param name="distMMbegin">start position of the ScanSurf Image</param>
    /// <param name="distMMend">end position of the ScanSurf Image</param>
    /// <param name="sharpen">Apply a Sharpen filter on the image or not</param>
    /// <param name="path">the path to store the image</param>
    /// <param name="compression">the compression level of the image (from 0 to 100)</param>
    public clsPPOutputImageObject(clsBMP output, System.Drawing.Rectangle region, int destwidth, int filenumber, int distMMbegin, int distMMend,
        bool sharpen, string path, int compression)
    {
        m_output = output;
        m_region = region;
        m_destwidth = destwidth;
        m_filenumber = filenumber;
        m_distMMbegin = distMMbegin;
        m_distMMend = distMMend;
        m_sharpen = sharpen;
        m_path = path;
        m_compression = compression;
    }

    /// <summary>
    /// Copy constructor of clsPPOutputImageObject
    /// </summary>
    /// <param name="outputimageobject">the object where to copy from</param>
    public clsPPOutputImageObject(clsPPOutputImageObject outputimageobject)
    {
        // Copies the reference to the image, so both objects share the same m_output bitmap.
        m_output = outputimageobject.m_output;
        m_region = outputimageobject.m_region;
        m_destwidth = outputimageobject.m_destwidth;
        m_filenumber = outputimageobject.m_filenumber;
        m_distMMbegin = outputimageobject.m_distMMbegin;
        m_distMMend = outputimageobject.m_distMMend;
        m_sharpen = outputimageobject.m_sharpen;
        m_path = outputimageobject.m_path;
        m_compression = outputimageobject.m_compression;
    }

}
