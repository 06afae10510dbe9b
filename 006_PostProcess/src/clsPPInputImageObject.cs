/// <summary>
/// This object will be put into the InputQueue
/// </summary>
public class clsPPInputImageObject
{
    // this is the sidescan image of the previous scanline
    public clsBMP m_Image2original;

    // this is the edge of the current image
    public clsBMP m_Image2edge;

    /// <summary>
    /// constructor of the clsPPInputImageObject
    /// </summary>
    /// <param name="Image2original">the Image2original image</param>
    /// <param name="Image2edge">the Image2edge image</param>
    public clsPPInputImageObject(clsBMP Image2original, clsBMP Image2edge)
    {
        m_Image2original = Image2original;
        m_Image2edge = Image2edge;
    }

    /// <summary>
    /// copy constructor of the clsPPInputImageObject
    /// </summary>
    /// <param name="inputimageobject">the object where to copy from</param>
    public clsPPInputImageObject(clsPPInputImageObject inputimageobject)
    {
        // Both objects share the same two bitmaps; only the references are copied.
        m_Image2original = inputimageobject.m_Image2original;
        m_Image2edge = inputimageobject.m_Image2edge;
    }
}
