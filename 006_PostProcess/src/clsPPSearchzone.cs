using System;
using System.Collections;
using System.Drawing;

/// <summary>
///  this class includes the search and restricted zones for right echo detection
/// </summary>
public class clsPPSearchzone
{
    /// <summary>
    /// Restricted zone
    /// </summary>
    private Hashtable m_restrictedzone;

    /// <summary>
    /// Searchzone, if only one searchzone is defined, the program searches only in this
    /// region, if more than one search zone is defined, the program searches in the 
    /// searchzone with the fewest water
    /// </summary>
    private Hashtable m_searchzone;

    /// <summary>
    /// width of the image
    /// </summary>
    private int m_width;

    /// <summary>
    /// height of the image
    /// </summary>
    private int m_height;


    /// <summary>
    /// getter-function for private variable restrictedzone
    /// </summary>
    public Hashtable restrictedzone
    {
        get { return m_restrictedzone; }
    }

    /// <summary>
    /// getter-function for private variable searchzone
    /// </summary>
    public Hashtable searchzone
    {
        get { return m_searchzone; }
    }

    #region constructors

    /// <summary>
    /// default constructor
    /// </summary>
    public clsPPSearchzone()
    {
        m_width = 0;
        m_height = 0;
        m_searchzone = new Hashtable();
        m_restrictedzone = new Hashtable();
    }

    /// <summary>
    /// constructor with given width and height
    /// </summary>
    /// <param name="width">the width of the image</param>
    /// <param name="height">the height of the image</param>
    public clsPPSearchzone(int width, int height)
    {
        m_width = width;
        m_height = height;
        m_searchzone = new Hashtable();
        m_restrictedzone = new Hashtable();
    }

    #endregion

    #region funktions to manipulate the search zone

    /// <summary>
    /// add a new searchzone to the searchzone function. This means, that the routine searches
    /// inside this area. All other regions(top/bottom up to a defined distance from the
    /// start of a searchzone) don't belong to the searchzone anystore
    /// </summary>
    /// <param name="newsearchzone">new searchzone (ractangle)</param>
    public void AddSearchzone(Rectangle newsearchzone)
    {
        // Keys are the current count, so they run 0, 1, 2 and so on as long as entries are only
        // added and then cleared together.
        m_searchzone.Add(m_searchzone.Count, newsearchzone);
        // Every search zone also adds two restricted zones, one above it and one below it, so
        // restrictedzone grows by two for each call.
        m_restrictedzone.Add(m_restrictedzone.Count, new Rectangle(0, 0, m_width - 1, newsearchzone.Y));
        m_restrictedzone.Add(m_restrictedzone.Count,
            new Rectangle(0, newsearchzone.Y + newsearchzone.Height, m_width - 1,
                m_height - (newsearchzone.Y + newsearchzone.Height)));
    }

    /// <summary>
    /// Searchzone to delete the water colums on upper and bottom part of the Side
    /// Scan Images
    /// </summary>
    public void AutoSearchZone(int starthour, float waterwidth)
    {
        // waterwidth is taken in hours on a 12-hour clock face, scaled against 6, so 1.5 with a
        // height of 1200 gives 300 pixels of water.
        int waterpixel = (int)(waterwidth / 6 * m_height);
        // Centres the water band on the clock position starthour, taken modulo 12, so hour 12 maps
        // the same as hour 0.
        int start = (int)(cAnalyserConsts.TIME2PIXEL[starthour % 12] * m_height - waterpixel / 2);

        // When the band lies fully inside the image, it is restricted and the parts above and
        // below it become two search zones.
        if (start >= 0 && start + waterpixel < m_height)
        {
            m_restrictedzone.Add(m_restrictedzone.Count, new Rectangle(0, start, m_width, waterpixel));

            m_searchzone.Add(m_searchzone.Count, new Rectangle(0, 0, m_width, start));
            m_searchzone.Add(m_searchzone.Count,
                new Rectangle(0, start + waterpixel, m_width, m_height - (start + waterpixel)));
        }
        else
        {
            if (start < 0)
            {
                // A negative start wraps around to the bottom of the image, because the sidescan
                // covers the full circumference.
                start = start + m_height;
            }
            // the searchzone is between two arrays
            m_restrictedzone.Add(m_restrictedzone.Count, new Rectangle(0, 0, m_width, (waterpixel - (m_height - start))));
            m_restrictedzone.Add(m_restrictedzone.Count, new Rectangle(0, start, m_width, m_height - start));

            m_searchzone.Add(m_searchzone.Count,
                new Rectangle(0, waterpixel - (m_height - start), m_width, m_height - waterpixel));
        }
    }

    /// <summary>
    /// reset the searchzone
    /// </summary>
    public void clearSearchzone()
    {
        m_restrictedzone.Clear();
        m_searchzone.Clear();
    }

    #endregion
}
