using System;
using TORLATIX.Core;
using System.Windows.Forms;
using System.IO;

/// <summary>
/// Run settings parsed from a string array, plus fixed template-matching values. The constructor
/// opens and writes the header of the CSV logfile under the output path.
/// </summary>
public class clsPPConfigParams
{

    /// <summary>
    /// size of the templates in template matching
    /// </summary>
    private int m_templatesize;

    /// <summary>
    /// number of templates in template matching
    /// </summary>
    private int m_numberofTemplates;

    /// <summary>
    /// height of the search image in template matching
    /// </summary>
    private int m_searchheight;

    /// <summary>
    /// width of the search image in template matchig
    /// </summary>
    private int m_searchwidth;

    /// <summary>
    /// space between two templates
    /// </summary>
    private int m_space;

    /// <summary>
    /// overlap of two SideScanImages
    /// </summary>
    private int m_overlap;

    /// <summary>
    /// Degree of compression of the JPG-Image
    /// </summary>
    private int m_compression;

    /// <summary>
    /// number of the actual ScanSurf Image
    /// </summary>
    private int m_filenumber;

    /// <summary>
    /// if this paramenter is set, the post process will know not to drive template
    /// matching, because of a good match for the determination of the distance
    /// </summary>
    private int m_correctMatching;

    /// <summary>
    /// actual width of the ScanSurf Image
    /// </summary>
    private int m_actualwidth;

    /// <summary>
    /// maximum deviation, which is allowed in template matching
    /// </summary>
    private int m_deviationglobal;

    private int m_deviationlocal;

    /// <summary>
    /// width of the extracted SideScan part from the original SideScanImage
    /// </summary>
    private int m_SSwidth;

    /// <summary>
    /// Angle of the transducer from vertical in degree
    /// </summary>
    private int m_startangle; //Default 6

    /// <summary>
    /// determines whether to write a logfile or not
    /// </summary>
    private bool m_writeLogFiles;

    /// <summary>
    /// determines whether to write output on the console or not
    /// </summary>
    private bool m_consoleoutput;

    /// <summary>
    /// is set if the images can't be translation in horizontal direction for any reason
    /// </summary>
    private bool m_notranslation;

    /// <summary>
    /// parameter for image filter
    /// </summary>
    private bool m_sharpen;

    /// <summary>
    /// Correction of Axial Rotation
    /// </summary>
    private bool m_correctAxialRot;

    /// <summary>
    /// path to store the ScanSurf Images
    /// </summary>
    private string m_path;

    /// <summary>
    /// width of one pixel in mm
    /// </summary>
    private float m_distMM;

    /// <summary>
    /// begin distance (mm) of the current ScanSurf Image file
    /// </summary>
    private float m_distMMbegin;

    /// <summary>
    /// end distance (mm) of the current ScanSurf Image file
    /// </summary>
    private float m_distMMend;

    /// <summary>
    /// Pixel per mm of the SideScanImages
    /// </summary>
    private float m_PixelPerMM;


    /// <summary>
    /// probability to find a right correlation in template matching
    /// </summary>
    private float m_probability;

    /// <summary>
    /// width in ° of the water colums on the Side Scan Images
    /// </summary>
    private float m_waterwidth;

    /// <summary>
    /// object of type StreamWriter, to write to a logfile
    /// </summary>
    private StreamWriter m_logfile;

    /// <summary>
    /// specifies the language the worker thread will work with
    /// </summary>
    private String m_language;

    public int templatesize
    {
        get { return m_templatesize; }
    }
    public int numberofTemplates
    {
        get { return m_numberofTemplates; }
    }
    public int searchheight
    {
        get { return m_searchheight; }
    }
    public int searchwidth
    {
        get { return m_searchwidth; }
    }
    public int space
    {
        get { return m_space; }
    }
    public int overlap
    {
        get { return m_overlap; }
        set { m_overlap = value; }
    }
    public int compression
    {
        get { return m_compression; }
    }
    public int filenumber
    {
        get { return m_filenumber; }
        set { m_filenumber = value; }
    }
    public int correctMatching
    {
        get { return m_correctMatching; }
        set { m_correctMatching = value; }
    }
    public int actualwidth
    {
        get { return m_actualwidth; }
        set { m_actualwidth = value; }
    }
    public int deviationglobal
    {
        get { return m_deviationglobal; }
    }
    public int deviationlocal
    {
        get { return m_deviationlocal; }
    }
    public int SSwidth
    {
        get { return m_SSwidth; }
    }
    public int startangle
    {
        get { return m_startangle; }
    }
    public bool writeLogFiles
    {
        get { return m_writeLogFiles; }
    }
    public bool consoleoutput
    {
        get { return m_consoleoutput; }
    }
    public bool notranslation
    {
        get { return m_notranslation; }
        set { m_notranslation = value; }
    }
    public bool sharpen
    {
        get { return m_sharpen; }
        set { m_sharpen = value; }
    }
    public bool correctAxialRot
    {
        get { return m_correctAxialRot; }
        set { m_correctAxialRot = value; }
    }
    public string path
    {
        get { return m_path; }
    }
    public float distMM
    {
        get { return m_distMM; }
        set { m_distMM = value; }
    }
    public float distMMbegin
    {
        get { return m_distMMbegin; }
        set { m_distMMbegin = value; }
    }
    public float distMMend
    {
        get { return m_distMMend; }
        set { m_distMMend = value; }
    }
    public float pixelPerMM
    {
        get { return m_PixelPerMM; }
    }
    public float probability
    {
        get { return m_probability; }
    }
    public float waterwidth
    {
        get { return m_waterwidth; }
    }
    public StreamWriter logfile
    {
        get { return m_logfile; }
    }
    public String language
    {
        get { return m_language; }
    }


    // constructor
    public clsPPConfigParams(string[] temp)
    {
        // Fewer than five entries leave path, overlap, pixel-per-mm, compression and sidescan
        // width at zero or null.
        if (temp.Length >= 5)
        {
            m_path = temp[0].ToString();
            // The overlap argument is doubled. An input of 15 gives 30, which also sets
            // searchwidth to 50.
            m_overlap = 2 * clsNum.ToInt(temp[1]);
            m_PixelPerMM = (float)clsNum.ToDbl(temp[2]);
            m_compression = clsNum.ToInt(temp[3]);
            m_SSwidth = clsNum.ToInt(temp[4]);
        }

        if (temp.Length >= 8)
        {
            m_startangle = clsNum.ToInt(temp[5]);
            m_waterwidth = (float)clsNum.ToDbl(temp[6]);
            m_sharpen = Convert.ToBoolean(clsNum.ToInt(temp[7]));
        }

        // The language default applies with fewer than nine entries, the angle, water width and
        // sharpen defaults with fewer than eight.
        if (temp.Length >= 9)
        {
            m_language = temp[8].Trim();
        }
        else
        {
            // default initialisations
            if (temp.Length < 8)
            {
                m_startangle = 6; //Default angle value.
                m_waterwidth = 1.5f; //Default angle value
                m_sharpen = false;
            }
            m_correctAxialRot = false;
            m_language = "SUISSE_GE"; //Default language
        }

        // open the logfile
        Boolean OpenOK = false;
        // If the file can't be created, a message box says so and the constructor returns without
        // a logfile, which the caller takes as wrong parameters.
        while (!OpenOK)
        {
            try
            {
                // The filename is fixed, so each run overwrites the previous log in the same
                // folder.
                m_logfile = new StreamWriter(m_path + "\\PostProcessLogfile.csv");
                OpenOK = true;
            }
            catch (Exception e)
            {
                MessageBox.Show("The log file can't be created.\nException: " + e.Message, "Post Process",
                    MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
                return;
            }
        }

        m_logfile.WriteLine("Path;" + m_path);
        m_logfile.WriteLine("Overlap;" + m_overlap);
        m_logfile.WriteLine("Pixel per mm;" + m_PixelPerMM);
        m_logfile.WriteLine("Compression;" + m_compression);
        m_logfile.WriteLine("Sidescanwidth;" + m_SSwidth);
        m_logfile.WriteLine("Startangle;" + m_startangle);
        m_logfile.WriteLine("Waterwidth;" + m_waterwidth);
        m_logfile.WriteLine();
        // Column header for the per-image timing rows that are later appended through
        // WriteToLogfile. The fields are separated by semicolons.
        m_logfile.WriteLine(
            "Right Image;InitializeSearchImage [ms];InitializeTemplate [ms];CalcTemplates [ms];Matching [ms];Nr of correct Matches;Overlap [Pixel];CalcOpticalFlow [ms];Interpolation [ms];Total [ms]");


        // initialisation of further parameters
        m_templatesize = 12;
        m_numberofTemplates = 30;
        m_searchheight = 36;
        // The search image is 20 pixels wider than the overlap. This uses the doubled overlap, so
        // it must stay after the parse above.
        m_searchwidth = m_overlap + 20;
        m_space = 10;
        m_writeLogFiles = false;
        m_consoleoutput = false;
        m_actualwidth = 0;
        m_distMMbegin = 0;
        m_distMMend = 0;
        m_filenumber = 0;
        m_correctMatching = 0;
        m_distMM = 0;
        m_notranslation = false;
        m_probability = 0.9f;
        m_deviationglobal = 15;
        m_deviationlocal = 5;
    }

    /// <summary>
    /// write data to the logfile
    /// </summary>
    /// <param name="text">the text to be written to the logfile</param>
    public void WriteToLogfile(string text)
    {
        // Writes without a line break, so callers supply their own separators and line ends.
        m_logfile.Write(text);
    }

}
