/*
 * Stitches a folder of sorted SA*.jpg scans into output strip images, using a producer–consumer
 * pipeline of four threads. The calling thread loads bitmaps into one queue; PreprocessingJob
 * converts each to YUV, optionally corrects its axial shift and builds an edge image for a second
 * queue; MatchingJob matches templates against the current search image and hands finished strips
 * to a third queue; SSwriteJob writes those strips as tempSS files. Once matching ends, OpenFolder
 * saves the remaining output, writes summary lines to the log and, if the host agrees, copies
 * FRONTVIEW images to new names that carry a measured angle. The image state (search image,
 * template image, output canvas) lives in the static clsPPImages and is shared by these steps.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Drawing;
using TORLATIX.Core;
using System.Threading;
using System.Diagnostics;
using TORLATIX.ScanExplorer.PostProcess;

public class clsPostProcess
{
    #region Objects

    /// <summary>
    /// Search regions sized to the first image; templates are computed from it for every matched
    /// image.
    /// </summary>
    private clsPPSearchzone m_searchzone;
    /// <summary>
    /// Number of images matched so far; the divisor for the quality figure and the remaining-time
    /// estimate.
    /// </summary>
    private int m_count;
    private bool m_initDone;
    private clsPPConfigParams m_config;
    private String m_arguments;
    /// <summary>
    /// Set by a cancel, a too-short file list or a finished run; the main read loop and MatchingJob
    /// stop when they see it.
    /// </summary>
    private bool m_exit;
    /// <summary>
    /// Raw bitmaps from the calling thread to PreprocessingJob.
    /// </summary>
    private clsPPObjectQueue m_queueSA;
    /// <summary>
    /// Finished strips from MatchingJob to SSwriteJob; a null item marks the end.
    /// </summary>
    private clsPPObjectQueue m_queueSS;
    /// <summary>
    /// Preprocessed image and edge-image pairs from PreprocessingJob to MatchingJob.
    /// </summary>
    private clsPPObjectQueue m_queueimages;
    private FileInfo[] m_filelist;
    private Int32 m_numberOfFiles;
    /// <summary>
    /// False while SSwriteJob is writing a strip and true after each save, so MatchingJob can tell
    /// when the writer is idle.
    /// </summary>
    private Boolean m_killSSwriteJob = false;
    private Thread m_matchingthread;
    private Thread m_preprocessinghread;
    private Thread m_SSwritethread;
    /// <summary>
    /// Last accepted axial offset, carried from one image to the next so that each new measurement
    /// is limited relative to it.
    /// </summary>
    private int lastOffset = 0;
    /// <summary>
    /// Position per SA file, parsed from its name; written only by PreprocessingJob from index 1
    /// on, so index 0 stays 0.
    /// </summary>
    private float[] m_distArray;
    /// <summary>
    /// Angle value per SA file, filled alongside m_distArray and looked up when FRONTVIEW files are
    /// renamed.
    /// </summary>
    private int[] m_angleArray;
    #endregion

    #region Properties

    public bool initDone { get { return m_initDone; } }
    public String arguments { get { return m_arguments; } }
    public bool exit { get { return m_exit; } }
    public clsPPConfigParams config { get { return m_config; } }

    #endregion

    #region Events

    public event UpdateFilenameDelegate UpdateFilename;
    public event UpdateQualityDelegate UpdateQuality;
    public event UpdateTimeDelegate UpdateTime;
    public event SetProgressDelegate SetProgress;
    public event SetMaxProgressDelegate SetMaxProgress;
    public event SetFormTextDelegate SetFormText;
    public event FinishedDelegate Finished;
    public event DoEventsDelegate DoEvents;
    public event NotEnoughSADelegate NotEnoughSA;

    #endregion

    #region Initialization

    /// <summary>
    /// Every argument is joined with a trailing space and the result is split on ';', so parameters
    /// may span several command-line tokens. At least five fields are required. Any zero or
    /// negative key setting (a zero compression or start hour excepted), or a log file that can't be created,
    /// leaves initDone false and exit true.
    /// </summary>
    public clsPostProcess(String[] Args)
    {
        m_exit = false;
        m_arguments = "";
        foreach (String arg in Args)
        {
            m_arguments += arg + " ";   
        }
        if (Args.Length >= 1)
        {
            String[] args = m_arguments.Split(";".ToCharArray());
            if (args.Length >= 5)
            {
                m_config = new clsPPConfigParams(args);
                if ((m_config.logfile != null) && (m_config.path.Length > 0) && (m_config.overlap > 0) && (m_config.pixelPerMM > 0) && (m_config.compression >= 0) &&
                    (m_config.SSwidth > 0) && (m_config.startangle >= 0) && (m_config.waterwidth > 0))
                {
                    m_initDone = true;
                }
                else
                {
                    m_exit = true; m_initDone = false;
                }
            }
            else
            {
                m_exit = true; m_initDone = false;
            }
        }
        else
        {
            m_exit = true; m_initDone = false;
        }
    }

    #endregion

    #region Main Process

    public void OpenFolder()
    {
        Thread.CurrentThread.Name = "mainthread";
        
        DirectoryInfo di = new DirectoryInfo(m_config.path);
        // Sibling FRONTVIEW folder next to the scan folder; it is used only when output files are
        // renamed.
        DirectoryInfo di2 = new DirectoryInfo(di.Parent.FullName + @"\FRONTVIEW");

          // delete existing output files
        foreach (FileInfo fi in di.GetFiles("tempSS*.*"))
        {
            fi.Delete();
        }
        foreach (FileInfo fi in di.GetFiles("newSS*.*"))
        {
            fi.Delete();
        }

        // save all sorted filenames
        m_filelist = clsFH.GetSortedFilenames(di, "SA*.jpg");
        // Every event raised below is invoked without a null check, so each one needs a handler
        // before this method runs.
        m_numberOfFiles = m_filelist.Length;
        m_angleArray = new int[m_numberOfFiles];
        m_distArray = new float[m_numberOfFiles];
        if (m_numberOfFiles < 2) // no better matching can be done without any search image
        {
            m_exit = true;
            NotEnoughSA();
            return;
        }

        // Initialize some things
        SetMaxProgress(m_numberOfFiles);
        #region OpenFolder
        Stopwatch watch = new Stopwatch();
        watch.Start(); // start timer

        // Init first searchimage
        InitializeFirstSearchImage(m_filelist[0]);

        // Initialize Productconsumer queues and start threads
        m_queueSA = new clsPPObjectQueue();
        m_queueSS = new clsPPObjectQueue();
        m_queueimages = new clsPPObjectQueue();
        m_matchingthread = new Thread(new ThreadStart(MatchingJob));
        m_matchingthread.Name = "matchingthread";
        m_matchingthread.Start();
        m_preprocessinghread = new Thread(new ThreadStart(PreprocessingJob));
        m_preprocessinghread.Name = "preprocessinghread";
        m_preprocessinghread.Start();
        m_SSwritethread = new Thread(new ThreadStart(SSwriteJob));
        m_SSwritethread.Name = "SSwritethread";
        m_SSwritethread.Start();

        

        // Loop, start at number 1 because of first searchimage
        for (int j = 1; j < m_numberOfFiles; j++)
        {
            // Read Bitmaps into queue using Productconsumer
            m_queueSA.Produce(new clsBMP(m_filelist[j].FullName));
            // Lets the host handle its own events between reads, since this loop runs on the
            // calling thread.
            DoEvents();
            while ((m_queueSA.Lenght > 3) && !m_exit) // Not too many bitmaps to save RAM; a cancel ends the wait
            {
                Thread.Sleep(1);
            }
            if (m_exit) // abort while loop
            {
                break;
            }
        }
        // MatchingJob waits for the writer itself (see its end), so once it has ended the queued
        // strips have been dealt with.
        while ((m_matchingthread.IsAlive))
        {
            Thread.Sleep(1);
        }
        if (!m_exit)
        {
            // save searchimages
            m_config.distMMend = m_config.distMM + (clsPPImages.m_image2original.width - m_config.overlap) / m_config.pixelPerMM;
            Int32 destwidth = (int)Math.Round((m_config.distMMend - m_config.distMMbegin) * m_config.pixelPerMM);


            // resize to original value, considering the artificial overlap
            clsPPImages.m_output = new clsBMP(clsPPImages.m_output.ResizeBitmap(destwidth, new Rectangle(0, 0, m_config.actualwidth - m_config.overlap / 2, clsPPImages.m_output.height)));          
            // save to file considering the resizefactor and the artificial overlap
            if (clsPPImages.m_output.width > m_config.SSwidth)
            {
                // calculate new distance
                m_config.distMMend = m_config.distMMbegin + (m_config.distMMend - m_config.distMMbegin) * m_config.SSwidth / (float)clsPPImages.m_output.width;
                clsPPImages.SaveSSImage(m_config, new Rectangle(0, 0, m_config.SSwidth, clsPPImages.m_output.height), m_config.SSwidth);
                m_config.distMMend = m_config.distMM + (clsPPImages.m_image2original.width - m_config.overlap) / m_config.pixelPerMM;
                clsPPImages.SaveSSImage(m_config, new Rectangle(m_config.SSwidth, 0, clsPPImages.m_output.width - m_config.SSwidth, clsPPImages.m_output.height), clsPPImages.m_output.width - m_config.SSwidth);
            }
            else
            {
                clsPPImages.SaveSSImage(m_config, new Rectangle(0, 0, clsPPImages.m_output.width, clsPPImages.m_output.height), clsPPImages.m_output.width);
            }
            
            
            

            double mintime = watch.ElapsedMilliseconds;
            
            if (m_config.consoleoutput)
            {
                Console.WriteLine("Total Time: {0,4}ms", (int)mintime);
            }
            m_config.WriteToLogfile("Total Time [sec];" + (mintime / 1000.0).ToString("F2") + "\n");
            m_config.WriteToLogfile("Distance [m];" + (m_config.distMMend / 1000f).ToString("F2") + "\n");
            m_config.WriteToLogfile("Speed [m/min];" + (m_config.distMMend / (mintime / 60.0)).ToString("F2") + "\n");
            // Matched templates as a share of all templates tried, e.g. 450 correct of 10 images ×
            // 50 templates gives 90.
            m_config.WriteToLogfile("Quality [%];" + (m_config.correctMatching * 100 / (m_count * m_config.numberofTemplates)).ToString());
            m_config.logfile.Close();
            // The host's answer decides whether the FRONTVIEW copies are made and the tempSS files
            // are promoted; otherwise they stay as they are.
            if (Finished())
            {
                #region Rename Output Files
                foreach (FileInfo file in di2.GetFiles("FV*.jpg"))
                {
                    int arrayOffset = 0;
                    String newName = file.FullName;
                    // The second '_' field of the FRONTVIEW name is read as its position.
                    float position = (float)clsNum.ToDbl(file.Name.Split(("_").ToCharArray())[1]);

                    // Counts the leading entries below the position, capped at the last index.
                    // With distances 0, 100, 200, 300 and position 150 the offset ends at 2, the
                    // first SA file at or beyond it.
                    for (int i = 0; i < m_numberOfFiles - 1; i++)
                    {
                        if (m_distArray[arrayOffset] < position)
                        {
                            arrayOffset++;
                        }
                    }
                    String newAngle = m_angleArray[arrayOffset].ToString();

                    // Add angle to filename
                    String[] splittedFilename = file.Name.Split("_".ToCharArray());
                    // Five parts: the angle is added before the extension, so FV_a_b_c_d.jpg
                    // becomes FV_a_b_c_d_200.jpg.
                    if (splittedFilename.Length == 5)
                    {
                        int index = newName.LastIndexOf(".");
                        newName = newName.Insert(index, "_" + newAngle);
                    }
                    else if (splittedFilename.Length > 6)
                    {
                        splittedFilename[5] = newAngle;
                        newName = Path.Combine(file.DirectoryName, String.Join("_", splittedFilename));
                    }
                    else if (splittedFilename.Length == 6)
                    {
                        // Exactly six parts: field 5 carries the extension, so it is rebuilt as
                        // the angle plus the extension.
                        splittedFilename[5] = newAngle + file.Extension;
                        newName = Path.Combine(file.DirectoryName, String.Join("_", splittedFilename));
                    }

                    // The copy gets a "tmp" prefix on its file name and the original stays;
                    // FileInfo.CopyTo throws if that name already exists.
                    newName = newName.Insert(newName.LastIndexOf(Path.DirectorySeparatorChar) + 1, "tmp");
                    file.CopyTo(newName);
                }
                foreach (FileInfo fi in di.GetFiles("tempSS*.*"))
                {
                    // Substring(4) drops "temp", so tempSS0003_... becomes newSS0003_....
                    File.Move(fi.FullName, di.FullName + @"\new" + fi.Name.Substring(4));
                }
                #endregion
            }
            m_exit = true;
        }
        #endregion
    }

    public void SSwriteJob()
    {
        while (true)
        {
            // Consume blocks until a strip is queued. The loop ends at the end mark (null) that
            // MatchingJob queues behind the last strip.
            clsPPOutputImageObject obj = (clsPPOutputImageObject)m_queueSS.Consume();
            if (obj == null)
            {
                return;
            }
            m_killSSwriteJob = false;
            // Scales the strip's region of the output canvas to its target width and converts it
            // back to RGB before any sharpening and saving.
            clsBMP bmp = new clsBMP(obj.m_output.ResizeBitmap(obj.m_destwidth, obj.m_region));
            bmp.YUVtoRGB();
            if (obj.m_sharpen)
            {
                bmp.SharpenFilter();
            }
            // D6 formatting needs integer positions; e.g. file 3, 1200 to 2450, width 800 gives
            // \tempSS0003_001200_002450_0800.jpg.
            String filename = @"\tempSS" + obj.m_filenumber.ToString("D4") +
                "_" + obj.m_distMMbegin.ToString("D6") +
                "_" + obj.m_distMMend.ToString("D6") +
                "_" + bmp.width.ToString("D4") + ".jpg";
            bmp.SaveJPG(obj.m_path + filename, obj.m_compression);
            m_killSSwriteJob = true;
        }
    }

    /// <summary>
    /// Runs exactly once per SA file after the first, consuming m_queueSA in the order the calling
    /// thread filled it.
    /// </summary>
    private void PreprocessingJob()
    {
        for (int j = 1; j < m_numberOfFiles; j++)
        {
            clsBMP img2 = new clsBMP((clsBMP)m_queueSA.Consume());
            img2.RGBtoYUV();
            // Filtering is limited to the first templatesize + 2 columns, over the full height.
            Rectangle region = new Rectangle(0, 0, m_config.templatesize + 2, img2.height);
                    clsBMP edgeImg = new clsBMP(img2);
                    // Correct Rotation
            if (m_config.correctAxialRot)
            {
                int lineOffset = 0;
                // The search window grows with image height; the result is the measured offset for
                // this image.
                lineOffset = edgeImg.calcShift2Center(lastOffset, 5 + (edgeImg.height / 180), edgeImg.height / 4, m_config.startangle);
                m_config.WriteToLogfile(lineOffset.ToString()+";");
                // A jump larger than 1 + height/180 is not trusted: this image keeps the last
                // offset and lastOffset moves one step toward the new value. With height 1800 the
                // limit is 11, so a reading of 30 after 0 applies 0 and moves lastOffset to 1,
                // while a reading of 8 is taken as it is.
                if (Math.Abs(lineOffset - lastOffset) > 1 + edgeImg.height / 180)
                {
                    int newOffset = lineOffset;
                    lineOffset = lastOffset;
                    lastOffset += Math.Sign(newOffset - lastOffset);
                }
                else
                {
                    lastOffset = lineOffset;
                }
                m_config.WriteToLogfile(lineOffset.ToString() + ";");
                // Scales the offset so the full image height maps to 36000; e.g. offset 10 at
                // height 1800 gives 200.
                m_angleArray[j] = lineOffset * 36000 / edgeImg.height;
                m_distArray[j] = (float)clsNum.ToDbl(m_filelist[j].Name.Split(("_.").ToCharArray())[1]);
                img2.Shift(lineOffset, m_config.startangle);
                // The edge image is rebuilt from the shifted image so edges and pixels line up;
                // without rotation correction it stays an unfiltered copy.
                edgeImg = new clsBMP(img2);
                edgeImg.MedianFilter(1, region);
                edgeImg.NonMaxSuppression(region, true, true);
               
            }
                    m_queueimages.Produce(new clsPPInputImageObject(img2, edgeImg));
                    // Holds at most a few preprocessed images at once to limit memory, waiting for
                    // MatchingJob to consume them.
                    while (m_queueimages.Lenght > 3)
                    {
                        Thread.Sleep(1);
                    }
        }

    }
    public void MatchingJob()
    {
        int Progress = 1;
        int Time = 0;
        int TimeSaveImageThread = 0;

        Stopwatch watch = new Stopwatch();
        clsPPMatchingArray MatchingArray = new clsPPMatchingArray(m_config);

        for (int j = 1; j < m_numberOfFiles; j++)
        {
            SetProgress(1);
            // Percentage of images started, e.g. with 5 files (4 to match) the first pass shows
            // 25%.
            SetFormText("" + 100 * Progress / (m_numberOfFiles - 1) + "% ValvaRia ScanExplorer Post Process");
            m_config.WriteToLogfile(m_filelist[j].Name+";");
            if (m_config.consoleoutput)
            {
                Console.WriteLine("\n\n" + m_filelist[j].Name);
            }
            watch.Start();

            // Init Searchimage
            if (Progress != 1)
            {
                TimeSaveImageThread = InitializeSearchImage();
            }
            m_config.WriteToLogfile(TimeSaveImageThread.ToString()+";");

            // Init Templateimage
            InitializeTemplate(m_filelist[j]);
            m_count++; // neccessary to calc quality
            // Calc Templates from Currentimage
            MatchingArray.CalculateTemplates(m_searchzone);

            // Match templates in Searchimage
            MatchingArray.Match();
            
            System.Drawing.PointF[,] points = MatchingArray.CalculateOpticalFlowfield(m_count);
            // Passes the strip queue by reference so finished parts of the canvas can be queued
            // for SSwriteJob.
            MatchingArray.ConnectStripes(points, ref m_queueSS);

            double mintime = watch.ElapsedMilliseconds;
            if (m_config.consoleoutput)
            {
                Console.WriteLine("Total Time:              {0,4}ms", (int)mintime);
            }
            m_config.WriteToLogfile(((int)mintime).ToString() + "\n");
            Time += (int)mintime;

            // Update info for the gui
            UpdateTime(TimeSpan.FromSeconds((double)(Time / m_count * (m_numberOfFiles - m_count) / 1000)).ToString());
            UpdateQuality((m_config.correctMatching * 100 / (m_count * m_config.numberofTemplates)).ToString() + "%");
            Progress++;
            if (m_exit) // force thread exit
            {
                break;
            }

        }
        // The writer ends at the end mark queued behind the last strip, so the queue is empty again
        // only once every strip is written. Without any strip file there is nothing to wait for.
        m_queueSS.Produce(null);
        while (((!m_killSSwriteJob) || (m_queueSS.Lenght != 0)) && MatchingArray.atleastoneSSfile)
        {
            Thread.Sleep(1);
        }
    }
    #endregion

    #region Sub-Processes

    private int InitializeFirstSearchImage(FileInfo File)
    {
        Stopwatch watch = new Stopwatch(); // use to determine time 
        watch.Start(); // start the timer

        clsPPImages.createImage1original(File.FullName);
        clsPPImages.m_image1original.RGBtoYUV();
        // The text between the first '_' and the next '_' or '.' in the name is read as the start
        // position.
        m_config.distMMbegin = (float)clsNum.ToDbl(File.Name.Split(("_.").ToCharArray())[1]);
        m_searchzone = new clsPPSearchzone(clsPPImages.m_image1original.width, clsPPImages.m_image1original.height);
        m_searchzone.AutoSearchZone(m_config.startangle, m_config.waterwidth);
	    // Example: searchheight 60, templatesize 20, height 1000 gives a zone at y 20, width 21,
	    // height 960, starting at column 1.
	    m_searchzone.AddSearchzone(new Rectangle(1, (m_config.searchheight - m_config.templatesize)/2, m_config.templatesize + 1, clsPPImages.m_image1original.height - (m_config.searchheight+m_config.templatesize)/2));

        // Artificial overlap
        clsPPImages.createOutput(m_config.SSwidth + 4 * clsPPImages.m_image1original.width, clsPPImages.m_image1original.height);
        clsPPImages.m_output.FillImage(clsPPImages.m_image1original, new Rectangle(m_config.overlap / 2, 0, clsPPImages.m_image1original.width - m_config.overlap / 2, clsPPImages.m_image1original.height));
        // Half the overlap is counted as already covered, e.g. width 640 and overlap 40 give
        // actualwidth 620.
        m_config.actualwidth = clsPPImages.m_image1original.width - m_config.overlap / 2;
        clsPPImages.createImage1original(clsPPImages.m_output, new Rectangle(0,0,m_config.actualwidth, clsPPImages.m_output.height));

        double mintime = watch.ElapsedMilliseconds;
        if (m_config.consoleoutput)
        {
            Console.WriteLine("Init SearchImage:        {0,4}ms", (int)mintime);
        }
        return (int)mintime;
    }
    private int InitializeSearchImage()
    {
        Stopwatch watch = new Stopwatch(); // use to determine time 
        watch.Start(); // start the timer
        // The new search image is the stretch of canvas ending at actualwidth, as wide as the
        // current template image.
        clsPPImages.createImage1original(clsPPImages.m_output, new Rectangle(m_config.actualwidth - clsPPImages.m_image2original.width, 0, clsPPImages.m_image2original.width, clsPPImages.m_output.height));

        double mintime = watch.ElapsedMilliseconds;
        if (m_config.consoleoutput)
        {
            Console.WriteLine("Init SearchImage:        {0,4}ms", (int)mintime);
        }
        return (int)mintime;
    }
    private void InitializeTemplate(FileInfo File)
    {
        Stopwatch watch = new Stopwatch(); // use to determine time 
        watch.Start(); // start the timer

        m_config.distMM = (float)clsNum.ToDbl(File.Name.Split(("_.").ToCharArray())[1]);
        UpdateFilename(File.Name);

        // Blocks until PreprocessingJob has produced the next image pair.
        clsPPInputImageObject inputimage = (clsPPInputImageObject)m_queueimages.Consume();
        clsPPImages.createImage2original(inputimage.m_Image2original);
        clsPPImages.createImage2edge(inputimage.m_Image2edge);

        double mintime = watch.ElapsedMilliseconds;
        if (m_config.consoleoutput)
        {
            Console.WriteLine("Init TemplateImage:      {0,4}ms", (int)mintime);
        }
        m_config.WriteToLogfile(((int)mintime).ToString() + ";");
    }
    #endregion

    public void FormClosedEvent()
    {
        DirectoryInfo di = new DirectoryInfo(m_config.path);
        
          // delete unneccessary files
        foreach (FileInfo fi in di.GetFiles("tempSS*.*"))
        {
            fi.Delete();
        }
        m_config.WriteToLogfile("PostProcess aborted!!");
        m_config.logfile.Flush();

        // Each worker is aborted only if it was created; the wait below runs only if all three
        // exist.
        if (m_SSwritethread != null)
        {
            m_SSwritethread.Abort();
        }
        if (m_preprocessinghread != null)
        {
            m_preprocessinghread.Abort();
        }
        if (m_matchingthread != null)
        {
            m_matchingthread.Abort();
        }

        
        // wait for exit of all threads
        #region wait to exit
        if ((m_matchingthread != null) && (m_preprocessinghread != null) && (m_SSwritethread != null))
        {
            while (m_matchingthread.IsAlive || m_preprocessinghread.IsAlive || m_SSwritethread.IsAlive)
            {
                Thread.Sleep(1);
            }
        }
        #endregion
        
        m_exit = true;
    }
    public bool ScanExplorerWindowIsVisible()
    {
        // True when any visible top-level window title starts with "ScanExplorer".
        cEnumWindows windowsenumarator = new cEnumWindows();
        windowsenumarator.GetWindows();
        foreach (cEnumWindowsItem item in windowsenumarator.Items)
        {
            if ((item.Visible) && (item.Text.StartsWith("ScanExplorer")))
            {
                return true;
            }
        }
        return false;
    }


    #region Delegate functions
    // to provide thread safety, functions to start if something happens
    public delegate void UpdateFilenameDelegate(string filename);
    public delegate void UpdateQualityDelegate(string quality);
    public delegate void UpdateTimeDelegate(string time);
    public delegate void SetProgressDelegate(int value);
    public delegate void SetMaxProgressDelegate(int maximum);
    public delegate void SetFormTextDelegate(string text);
    public delegate Boolean FinishedDelegate();
    public delegate void DoEventsDelegate();
    public delegate void NotEnoughSADelegate();
    #endregion
}
