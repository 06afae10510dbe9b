using System.Drawing;

/// <summary>
/// This class is used to pass images that have to be accessible to all threads
/// </summary>
class clsPPImages
{
    // the output image
    public static    clsBMP m_output;

    // the original image of the right image
    // with the original and sidescan merged together
    public static    clsBMP m_image1original;

    // the original image of the left image
    public static    clsBMP m_image2original;

    // the sidescan image of the left image
    public static    clsBMP m_image2edge;

    /// <summary>
    /// create a new original image of the left image, which will content the left image
    /// respectively left side scan image
    /// </summary>
    /// <param name="name">the file name of the image</param>
    public static void createImage2original(string name)
    {
        m_image2original = new clsBMP(name);
    }

    /// <summary>
    /// create a new original image of the left image, which will content the left image
    /// </summary>
    /// <param name="image">the image to copy</param>
    public static void createImage2original(clsBMP image)
    {
        m_image2original = new clsBMP(image);
    }

    /// <summary>
    /// create a new image containing the edges of the left image, which will content 
    /// the side scan of the left image, which was partly erased
    /// </summary>
    public static void createImage2edge(clsBMP bmp)
    {
        m_image2edge = new clsBMP(bmp);
    }

    /// <summary>
    /// creates the original image of the right image, which contains the right image
    /// and the edge of the left image merged together
    /// </summary>
    /// <param name="bmp">the original image of the right image</param>
    /// <param name="region">the edge of the left image as Rectangle</param>
    public static void createImage1original(clsBMP bmp, Rectangle region)
    {
        m_image1original = new clsBMP(bmp, region);
    }
    /// <summary>
    /// creates the original image of the right image, which contains the right image
    /// and the edge of the left image merged together
    /// </summary>
    /// <param name="name">the file name of the image</param>
    public static void createImage1original(string name)
    {
        m_image1original = new clsBMP(name);
    }

    /// <summary>
    /// Create the output image with the specified width and height
    /// </summary>
    /// <param name="width">the width of the output image</param>
    /// <param name="height">the height of the output image</param>
    public static void createOutput(int width, int height)
    {
        m_output = new clsBMP(width, height);
    }

    /// <summary>
    /// Resizes the given region of the shared output to destwidth, converts it from YUV to RGB,
    /// optionally sharpens it, and writes it as a JPEG under config.path. It then advances config
    /// so the next file continues where this one ended.
    /// </summary>
    public static void SaveSSImage(clsPPConfigParams config, System.Drawing.Rectangle region, int destwidth)
    {
        // Works on a new clsBMP built from the resized bitmap, so the colour conversion and
        // sharpening below act on that image rather than on m_output directly.
        clsBMP output = new clsBMP(m_output.ResizeBitmap(destwidth, region));
        output.YUVtoRGB();
        if (config.sharpen)
        {
            output.SharpenFilter();
        }
        // The name holds the file number in four digits, begin and end distance in mm in six
        // digits, and the output width in four digits, for example
        // tempSS0003_001200_002450_0512.jpg. The float distances are truncated to int, not
        // rounded.
        string name = @"\tempSS" + config.filenumber.ToString("D4") + "_" + ((int)config.distMMbegin).ToString("D6") + "_" +
            ((int)config.distMMend).ToString("D6") + "_" + output.width.ToString("D4") + ".jpg";
        output.SaveJPG(config.path + name, config.compression);
        // The next file starts at this file's end distance, so consecutive files cover the scan
        // without gaps; this must run after the name has been built.
        config.distMMbegin = config.distMMend;
        config.filenumber++;
    }
}
