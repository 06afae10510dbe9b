/*
 * Aligns each new image stripe (image2) with the previous one (image1), both held in the static
 * clsPPImages, and stitches it onto a growing output image. CalculateTemplates picks the rows of
 * image2 with the strongest edges as templates and places a search area for each at the right edge
 * of image1. Match correlates every template inside its search area. CalculateOpticalFlowfield
 * then filters those matches, interpolates a translation for every row, corrects image2's
 * brightness and returns a per-pixel sampling field. ConnectStripes has the same field type; it
 * blends image2 into the output and queues finished pieces. The calls depend on each other's
 * results in that order, and they share state through m_config (overlap, actualwidth,
 * notranslation, distMMbegin, filenumber) and through m_ochanges, which carries brightness
 * corrections from one sample to the next.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Drawing;
using System.IO;
using System.Diagnostics;

namespace TORLATIX.ScanExplorer.PostProcess
{
    /// <summary>
    /// This class provides image-stiching
    /// </summary>
    internal class clsPPMatchingArray
    {
        /// <summary>
        /// Side length of the square patches used for brightness comparison;
        /// CalculateOpticalFlowfield passes it as brightnesswidth to both VerifyMatching and
        /// CalcBrightnessdiff.
        /// </summary>
        const int framesize = 3;
        /// <summary>
        /// One accepted match: the translation vector, the template's top row in image2, and the
        /// per-channel brightness difference from GetBrightnessDiff, which CalcBrightnessdiff
        /// indexes as channels 0 to 2.
        /// </summary>
        private struct tvec
        {
            public Point vec;
            public int yPos;
            public float[] brightnessdiff; 
        }

        /// <summary>
        /// Shared configuration that several methods also write back into, for example overlap,
        /// actualwidth, notranslation, distMMbegin, filenumber and correctMatching.
        /// </summary>
        clsPPConfigParams m_config;

        /// <summary>
        /// One matcher per template. Index order follows template row order, because
        /// GetBestTemplates sorts the chosen rows before CalculateTemplates assigns them, and
        /// VerifyMatching compares each entry with its index neighbours.
        /// </summary>
        cPPMatching[] m_match;

        /// <summary>
        /// Column brightness changes kept from the last CalcBrightnessdiff call, stored as [row,
        /// control column, channel]. It is null until the first call, and a later sample falls back
        /// to it when too many of its own changes differ strongly.
        /// </summary>
        float[, ,] m_ochanges;

        /// <summary>
        /// Becomes true the first time ConnectStripes hands an output image to the queue, and is
        /// never reset here.
        /// </summary>
        bool m_atleastoneSSfile = false;
        public bool atleastoneSSfile
        {
            get
            {
                return m_atleastoneSSfile;
            }
        }
        #region constructor

        /// <summary>
        /// Only allocates the matchers; they receive their template and search area later, in
        /// CalculateTemplates.
        /// </summary>
        public clsPPMatchingArray(clsPPConfigParams config)
        {
            m_config = config;
            m_match = new cPPMatching[m_config.numberofTemplates];
            for (int i = 0; i < m_match.Length;i++)
                m_match[i] = new cPPMatching(m_config);
        }

        #endregion

        #region Templates
        /// <summary>
        /// This method creates the reference templates
        /// </summary>
        public void CalculateTemplates(clsPPSearchzone searchzone)
        {
            // start the Stopwatch
            Stopwatch hiPerfTimer = new Stopwatch();
            hiPerfTimer.Start();
            // Holds one score per candidate template top row in image2, for example height 1000
            // and templatesize 32 give 968 rows. Every search-zone rectangle writes into this same
            // array by ref.
            float[] edgevalue = new float[clsPPImages.m_image2original.height - m_config.templatesize];
            foreach (Rectangle rect in searchzone.searchzone.Values)
            {
                clsPPImages.m_image2edge.GetMostEdgeRectangle(ref edgevalue, m_config.templatesize, rect);
            }
            // Row 0 holds the chosen template rows in ascending order, and row 1 holds their edge
            // scores.
            float[,] best = GetBestTemplates(ref edgevalue);
            for (int i = 0; i < m_config.numberofTemplates; i++)
            {
                // Each template is a templatesize square in image2 at x = 1, starting at its
                // chosen row.
                m_match[i].CreateTemplate(1, (int)best[0,i], m_config.templatesize, m_config.templatesize);
                // The search area sits at the right edge of image1 (x = width - searchwidth - 1),
                // centred vertically on the template and clamped inside the image. Example:
                // template Y 10, searchheight 100, templatesize 32 gives 10 - 34 = -24, which is
                // clamped to 0.
                m_match[i].CreateSearcharea(clsPPImages.m_image1original.width - m_config.searchwidth - 1, clsMath.Clamp(m_match[i].template.Y - (m_config.searchheight - m_config.templatesize) / 2, 0, clsPPImages.m_image1original.height - m_config.searchheight), m_config.searchwidth, m_config.searchheight);
            }

            // stop the Stopwatch
            double elapsed = hiPerfTimer.ElapsedMilliseconds;
            // Each stage appends one elapsed-time field ending in ';' to the same log record.
            if (m_config.consoleoutput) Console.WriteLine("Time for Templates:      {0,4}ms", (int)elapsed);
            m_config.WriteToLogfile((((int)elapsed).ToString() + ";"));
        }

        /// <summary>
        /// Seeks array with templates, in which the edges are most.
        /// </summary>
        /// <param name="array">Array with verticalen edgevalues</param>
        /// <returns>2-dimensional array</returns>
        private float[,] GetBestTemplates(ref float[] array)
        {
            // Row 0 carries the original row index next to its score in row 1, so the index
            // survives the sort.
            float[,] edgevalues = new float[2, array.Length];
            // Unfilled slots keep row 0 and score 0. A template left at row 0 is later discarded
            // by VerifyMatching's temp.Y == 0 check.
            float[,] best = new float[2, m_config.numberofTemplates];
            // Minimum vertical distance between two chosen templates: one template height plus the
            // configured space.
            int range = m_config.templatesize + m_config.space;
            
            // Init
            for (int i = 0; i < array.Length; i++)
            {
                edgevalues[0, i] = i;
                edgevalues[1, i] = array[i];
            }
            // Sorts by the score row. The loop below walks from the last index downward, taking
            // candidates in the order that sort leaves at the end.
            clsMath.Combsort(ref edgevalues, array.Length, 1);            

            // search for most edged lines
            for (int i = array.Length - 1, best_index = 0; i > 0 && best_index < m_config.numberofTemplates; i--)
            {
                bool allowed = true;
                for (int b = 0; b < m_config.numberofTemplates; b++)
                {
                    // A candidate is rejected if its start row or its end row (start + range)
                    // falls inside [b, b + range] of any slot. Example with range 40 and a chosen
                    // row 100: 120 fails on its start, 70 fails because 110 is inside, and 50
                    // passes because 90 < 100. Empty slots at 0 likewise block every candidate up
                    // to row 40.
                    if (((edgevalues[0, i] >= best[0, b]) && (edgevalues[0,i] <= (best[0, b] + range)) || 
                         ((edgevalues[0, i] + range) >= best[0, b]) && ((edgevalues[0, i] + range) <= (best[0, b] + range))))
                    {
                        allowed = false;
                    }
                }
                if (allowed)
                {
                    best[0, best_index] = edgevalues[0, i];
                    best[1, best_index] = edgevalues[1, i];
                    best_index++;
                }
            }

            // sortiere
            clsMath.Combsort(ref best, m_config.numberofTemplates, 0);
            return best;
        }

        #endregion

        #region Matching
        /// <summary>
        /// Calculates the translationvector between the templates and the searchareas. 
        /// </summary>
        public void Match()
        {
            // start the Stopwatch
            Stopwatch hiPerfTimer = new Stopwatch();
            hiPerfTimer.Start(); 
            
            // Horizontal offset of the previous match within its search area; -1 before the first
            // template.
            int last = -1;
            // The last five offsets, newest first. A -1 marks a slot that has no history yet.
            int[] respred = new int[5];
            for (int j = 0; j < respred.Length; j++)
                respred[j] = -1;
            for (int i = 0; i < m_config.numberofTemplates; i++)
            {
               for (int j = respred.Length-1; j > 0; j--)
                    respred[j] = respred[j-1];
                respred[0] = last;
                // Combsort works on a clone, so the history order is kept even if Combsort
                // reorders its input. Its result is passed to FCorrelateFast as the prediction.
                int prediction = clsMath.Combsort((int[])respred.Clone());

              // Correlates a clsBMP built from image2's template region against image1's search
              // area. The score is written into m_probability through ref, and the returned point
              // is the best position in image1.
              m_match[i].searchresult = clsPPImages.m_image1original.FCorrelateFast(new clsBMP(clsPPImages.m_image2original, m_match[i].template), m_match[i].searcharea, ref m_match[i].m_probability, prediction);
              
                // X is measured against the expected start of the overlap, width - overlap + 1, so
                // it is 0 when the overlap is exactly right. Example: width 1000, overlap 100
                // gives an expected X of 901, so a match at 905 yields X = 4. Y is the vertical
                // offset from the template row.
                m_match[i].CreateTranslationvector(m_match[i].searchresult.X - (clsPPImages.m_image1original.width - m_config.overlap + 1),
                    m_match[i].searchresult.Y - m_match[i].template.Y);
                // Stored relative to the search area, so the next template's prediction is
                // independent of where that area lies.
                last = m_match[i].searchresult.X - m_match[i].searcharea.X;
            }
            // stop the Stopwatch
            double elapsed = hiPerfTimer.ElapsedMilliseconds;
            if (m_config.consoleoutput) Console.WriteLine("Time for Matching:       {0,4}ms", (int)elapsed);
            m_config.WriteToLogfile((((int)elapsed).ToString() + ";"));
        }       

        /// <summary>
        /// calculates median value
        /// </summary>
        private int CalcMedian()
        {
            // Collects every template's match X. Combsort's result is returned and used by
            // VerifyMatching as the median.
            int[] x_arr = new int[m_config.numberofTemplates];
            for (int i = 0; i < m_config.numberofTemplates; i++)
                x_arr[i] = m_match[i].searchresult.X;
            return clsMath.Combsort(x_arr);
        }

        /// <summary>
        /// Compares the matchingresult of each template with its two neighbouring 
        /// templates. If the difference is higher then planned, the translationvector 
        /// will not be written in the array.
        /// </summary>
        private tvec[] VerifyMatching(int brightnesswidth)
        {
            // The median X is the reference each match is checked against in IsCorrectMatch,
            // together with its two neighbours.
            int median = CalcMedian();
            int correctMatches = 0;
            for (int i = 0; i < m_config.numberofTemplates; i++)
            {
                Rectangle temp = m_match[i].template;

                // A template at row 0, which includes any slot GetBestTemplates left unfilled, is
                // discarded with probability 0 and is not counted.
                if (temp.Y == 0)
                {
                    m_match[i].m_probability = 0f;
                    continue;
                }
                // Neighbours wrap around: the first template is compared with the last one and the
                // second, and the last template with its predecessor and the first.
                if (i == 0)
                    if (m_match[i].IsCorrectMatch(median, m_match[m_config.numberofTemplates - 1], m_match[i + 1]))
                        correctMatches++;
                    else
                        m_match[i].m_probability = 0;
                else if (i == m_config.numberofTemplates - 1)
                    if (m_match[i].IsCorrectMatch(median, m_match[m_config.numberofTemplates - 2], m_match[0]))
                        correctMatches++;
                    else
                        m_match[i].m_probability = 0;
                else
                    if (m_match[i].IsCorrectMatch(median, m_match[i - 1], m_match[i + 1]))
                        correctMatches++;
                    else
                        m_match[i].m_probability = 0;
            }

            // The array is sized by the count of IsCorrectMatch results that were true. The fill loop
            // below instead selects by probability > m_config.probability, so the two counts must
            // agree or the index k overruns.
            tvec[] tvector = new tvec[correctMatches];
            int k=0;
            for (int i = 0; i < m_config.numberofTemplates; i++)
            {
                if (m_match[i].m_probability > m_config.probability)
                {
                    // Accepted vectors keep the template order, so yPos ascends through the array.
                    // InterpolateFirstColumn and CalcBrightnessdiff both rely on that order.
                    tvector[k].vec = m_match[i].translationvector;
                    tvector[k].yPos = m_match[i].template.Y;
                    // Brightness is compared in a brightnesswidth square at the template corner in
                    // image2 and at the match corner in image1.
                    Rectangle area1 = new Rectangle(m_match[i].template.X, m_match[i].template.Y , brightnesswidth, brightnesswidth);
                    Rectangle area2 = new Rectangle(m_match[i].searchresult.X, m_match[i].searchresult.Y, brightnesswidth, brightnesswidth);
                    tvector[k].brightnessdiff = clsPPImages.m_image1original.GetBrightnessDiff(clsPPImages.m_image2original, area2, area1);
                    k++;
                }
            }

            // Running total across all samples; this sample's count also goes into the log.
            m_config.correctMatching += correctMatches;
            m_config.WriteToLogfile(correctMatches.ToString() + ";");            

            return tvector;
        }

        #endregion        

        #region Connect
        /// <summary>
        /// Blends image2 into the output with the given sampling field. Once the output is nearly
        /// full, the columns that make up one output file (SSwidth worth of millimetres) are cut
        /// off and queued, and the rest are shifted left.
        /// </summary>
        public void ConnectStripes(PointF[,] translation, ref clsPPObjectQueue queueout)
        {
            // start the Stopwatch
            Stopwatch hiPerfTimer = new Stopwatch();
            hiPerfTimer.Start();

            // translate Image_2
            m_config.actualwidth = clsPPImages.m_output.BlendImage(clsPPImages.m_image2original, translation, m_config.overlap, m_config.notranslation, m_config.actualwidth);

            // stop the Stopwatch
            double elapsed = hiPerfTimer.ElapsedMilliseconds;
            if (m_config.consoleoutput) Console.WriteLine("Time for Interpolation:  {0,4}ms", (int)elapsed);
            m_config.WriteToLogfile((((int)elapsed).ToString() + ";"));

            // save image
            int count;
            clsBMP imagetemp;
            // Only acts once fewer than one image2 width of free columns remain at the right of
            // the output buffer.
            if (m_config.actualwidth > clsPPImages.m_output.width - clsPPImages.m_image2original.width)
            {
                // One output file spans SSwidth pixels converted to millimetres via pixelPerMM,
                // starting at distMMbegin.
                m_config.distMMend = m_config.distMMbegin +  m_config.SSwidth / m_config.pixelPerMM;
                // Converts that millimetre span into output columns by scaling actualwidth by span
                // / covered, where covered is distMM - distMMbegin plus image2's width minus half
                // the overlap, in millimetres. Example: actualwidth 5000, span 100 mm, covered 125
                // mm gives count 4000.
                count = (int)((m_config.actualwidth * (m_config.distMMend - m_config.distMMbegin))
                    / (m_config.distMM - m_config.distMMbegin + (clsPPImages.m_image2original.width-m_config.overlap/2) / m_config.pixelPerMM));
                // If the file would need more columns than are safely filled, the buffer is
                // widened to count + 2 image widths, its content is carried over by FillImage, and
                // nothing is emitted for this stripe.
                if (count > m_config.actualwidth - clsPPImages.m_image2original.width)
                {
                    imagetemp = new clsBMP(count + 2 * clsPPImages.m_image2original.width, clsPPImages.m_output.height);
                    imagetemp.FillImage(clsPPImages.m_output);
                    clsPPImages.m_output = imagetemp;
                    return;
                }
                // The queued object receives a clsBMP built from the output and the rectangle of
                // the first count columns, along with file number, millimetre range and output
                // settings.
                queueout.Produce(new clsPPOutputImageObject(new clsBMP(clsPPImages.m_output), new Rectangle(0, 0, count, clsPPImages.m_output.height), m_config.SSwidth,
                    m_config.filenumber, (int)m_config.distMMbegin, (int)m_config.distMMend, m_config.sharpen, m_config.path, m_config.compression));
                m_config.distMMbegin = m_config.distMMend;
                m_config.filenumber++;
                // Moves the unqueued columns to the left edge and reduces actualwidth by count, so
                // the next file continues where this one ended.
                clsPPImages.m_output.CopyRegion(new Rectangle(count, 0, m_config.actualwidth - count, clsPPImages.m_output.height), new Point(0, 0));
                m_config.actualwidth -= count;
                m_atleastoneSSfile = true;
            }
        }
        #endregion connect

        #region BrightnessdiffAndOpticalFlow

        /// <summary>
        /// Interpolates the translationvectors linearly for every row of the first column.
        /// The rows behind the last vector are interpolated towards the first vector.
        /// </summary>
        private PointF[] InterpolateFirstColumn(tvec[] tvector)
        {
            // One translation per image row. Rows are filled by the two interpolation passes
            // below, and at least one vector is required.
            PointF[] translation = new PointF[clsPPImages.m_image2original.height];
            int y_begin, y_end, rows, counter;
            float delta_x, delta_y;
            // Linear interpolation between consecutive vectors. Example: X 2 at row 100 and X 6 at
            // row 300 give rows = 200 and delta 0.02, so row 200 gets X 4.
            for (int k = 0; k < tvector.Length - 1; k++)
            {
                y_begin = tvector[k].yPos;
                y_end = tvector[k + 1].yPos;
                rows = y_end - y_begin;
                delta_x = (float)(tvector[k + 1].vec.X - tvector[k].vec.X) / (float)rows;
                delta_y = (float)(tvector[k + 1].vec.Y - tvector[k].vec.Y) / (float)rows;
                counter = 0;
                for (int y = y_begin; y < y_end; y++)
                {
                    translation[y].X = tvector[k].vec.X + counter * delta_x;
                    translation[y].Y = tvector[k].vec.Y + counter * delta_y;
                    counter++;
                }
            }

            // last and first rows
            int last = tvector.Length - 1;
            y_begin = tvector[last].yPos;
            y_end = tvector[0].yPos;
            rows = clsPPImages.m_image1original.height - y_begin + y_end;
            delta_x = (float)(tvector[0].vec.X - tvector[last].vec.X) / (float)rows;
            delta_y = (float)(tvector[0].vec.Y - tvector[last].vec.Y) / (float)rows;
            counter = 0;
            for (int y = y_begin; y < clsPPImages.m_image1original.height; y++)
            {
                translation[y].X = tvector[last].vec.X + counter * delta_x;
                translation[y].Y = tvector[last].vec.Y + counter * delta_y;
                counter++;
            }
            for (int y = 0; y < y_end; y++)
            {
                translation[y].X = tvector[last].vec.X + counter * delta_x;
                translation[y].Y = tvector[last].vec.Y + counter * delta_y;
                counter++;
            }
            return translation;
        }

        /// <summary>
        /// Calculates the brightness differences between both images and corrects 
        /// the brightness of the second image.
        /// </summary>
        private void CalcBrightnessdiff(tvec[] tvector, PointF[] translation, int brightnesswidth, int samplenumber)
        {
            // Brightness is corrected at split_factor control columns across the width. max_step
            // caps the jump between neighbouring columns, and err_Reset counts strong deviations
            // from the previous sample.
            int split_factor = 5;
            int max_step = 20;
            int err_Reset = 0;

            int image_width = clsPPImages.m_image2original.width;
            int image_height = clsPPImages.m_image2original.height;            

            // brightdiff becomes the per-pixel, per-channel correction passed to ChangeBrightness.
            // changes holds the correction at the control columns for each row. ochanges starts
            // from the previous sample or from zeros.
            float[, ,] brightdiff = new float[image_height, image_width, 3];
            float[, ,] changes = new float[image_height, split_factor, 3];
            float[, ,] ochanges = m_ochanges ?? new float[image_height, split_factor, 3];
            SortedList my_sorted_list = new SortedList();
            float[, ,] brightnessImage2 = clsPPImages.m_image2original.GetBrightness();

            // Each control column takes the Combsort value of a spreading-pixel window of image2
            // brightness, collected in outlier_values_array.
            int spreading = 10;
            int spreading_half = spreading / 2;
            int spreading_vertical, spreading_vertical_half;
            int spreading_horizontal, spreading_horizontal_half;
            float[] outlier_values_array = new float[spreading];
            int[] columns = new int[split_factor];
            // Inner columns are evenly spaced, and the outer ones are inset by half a window so
            // the window stays inside the image. Example: width 1000 gives 5, 250, 500, 750, 995.
            for (int j = 1; j < split_factor - 1; j++)
                columns[j] = j * image_width / (split_factor - 1);
            columns[0] = spreading_half;
            columns[split_factor - 1] = image_width - spreading_half;

            // fetch brightnessdiffs
            for (int k = 0; k < tvector.Length; k++)
                my_sorted_list.Add(tvector[k].yPos, tvector[k].brightnessdiff);

            // additional brightnessdiffs in large gaps
            int max_gap = 2 * m_config.templatesize;
            int gap, parts, row;
            for (int k = 0; k < tvector.Length - 1; k++)
            {
                gap = tvector[k + 1].yPos - tvector[k].yPos;
                if (gap > max_gap)
                {
                    parts = (int)(Math.Floor((double)(gap / max_gap)) + 1d);
                    for (int j = 1; j < parts; j++)
                    {
                        row = tvector[k].yPos + gap / parts * j;
                        Rectangle area1 = new Rectangle(1, row, brightnesswidth, brightnesswidth);
                        Rectangle area2 = new Rectangle(clsPPImages.m_image1original.width - m_config.overlap + 1 + (int)translation[row].X, row + (int)translation[row].Y, brightnesswidth, brightnesswidth);
                        my_sorted_list.Add(row, clsPPImages.m_image1original.GetBrightnessDiff(clsPPImages.m_image2original, area2, area1));
                    }
                }
            }
            // The gap below the last vector ends at height - templatesize rather than at the image
            // bottom.
            gap = clsPPImages.m_image1original.height - m_config.templatesize - tvector[tvector.Length - 1].yPos;
            if (gap > max_gap)
            {
                parts = (int)(Math.Floor((double)(gap / max_gap)) + 1d);
                for (int j = 1; j < parts; j++)
                {
                    row = tvector[tvector.Length - 1].yPos + gap / parts * j;
                    Rectangle area1 = new Rectangle(1, row, brightnesswidth, brightnesswidth);
                    Rectangle area2 = new Rectangle(clsPPImages.m_image1original.width - m_config.overlap + 1 + (int)translation[row].X, row + (int)translation[row].Y, brightnesswidth, brightnesswidth);
                    my_sorted_list.Add(row, clsPPImages.m_image1original.GetBrightnessDiff(clsPPImages.m_image2original, area2, area1));
                }
            }
            // Same sampling for the rows above the first vector, counted from row 0.
            gap = tvector[0].yPos;
            if (gap > max_gap)
            {
                parts = (int)(Math.Floor((double)(gap / max_gap)) + 1d);
                for (int j = 1; j < parts; j++)
                {
                    row = gap / parts * j;
                    Rectangle area1 = new Rectangle(1, row, brightnesswidth, brightnesswidth);
                    Rectangle area2 = new Rectangle(clsPPImages.m_image1original.width - m_config.overlap + 1 + (int)translation[row].X, row + (int)translation[row].Y, brightnesswidth, brightnesswidth);
                    my_sorted_list.Add(row, clsPPImages.m_image1original.GetBrightnessDiff(clsPPImages.m_image2original, area2, area1));
                }
            }

            // Each colour channel i (0 to 2) is processed independently through interpolation,
            // smoothing and column estimation.
            for (int i = 0; i < 3; i++)
            {
                int idx, idx1, cols;
                float y_val, y_val1, diffy, deltay;
                // Linearly interpolates the sampled differences between consecutive sample rows
                // into column 0 of brightdiff.
                for (int k = 0; k < my_sorted_list.Count - 1; k++)
                {
                    idx = (int)my_sorted_list.GetKey(k);
                    idx1 = (int)my_sorted_list.GetKey(k + 1);
                    cols = idx1 - idx;
                    y_val = ((float[])my_sorted_list.GetByIndex(k))[i];
                    y_val1 = ((float[])my_sorted_list.GetByIndex(k + 1))[i];
                    diffy = y_val1 - y_val;
                    deltay = diffy / cols;
                    int j = 0;
                    for (int ii = idx; ii < idx1; ii++)
                    {
                        brightdiff[ii, 0, i] = ((float[])my_sorted_list.GetByIndex(k))[i] + j * deltay;                        
                        j++;
                    }
                }
                //--------------------------------------------------------------
                #region Interpolation for last and first rows
                idx = (int)my_sorted_list.GetKey(my_sorted_list.Count - 1);
                idx1 = (int)my_sorted_list.GetKey(0);
                cols = clsPPImages.m_image1original.height - idx + idx1;
                y_val = ((float[])my_sorted_list.GetByIndex(my_sorted_list.Count - 1))[i];
                y_val1 = ((float[])my_sorted_list.GetByIndex(0))[i];
                diffy = y_val1 - y_val;
                deltay = diffy / cols;
                int counter = 0;
                for (int j = idx; j < clsPPImages.m_image1original.height; j++)
                {
                    brightdiff[j, 0, i] = ((float[])my_sorted_list.GetByIndex(my_sorted_list.Count - 1))[i] + counter * deltay;                    
                    counter++;
                }
                for (int j = 0; j < idx1; j++)
                {
                    brightdiff[j, 0, i] = ((float[])my_sorted_list.GetByIndex(my_sorted_list.Count - 1))[i] + counter * deltay;                    
                    counter++;
                }
                #endregion
                //--------------------------------------------------------------
                #region lowpass of the first column
                
                spreading_vertical = 80;
                spreading_vertical_half = spreading_vertical / 2;                
                // Copying first keeps the sliding sum reading unsmoothed values while brightdiff
                // is overwritten in place.
                float[] lowpassarray = new float[image_height];
                for (int x = 0; x < image_height; x++)
                    lowpassarray[x] = brightdiff[x, 0, i];
                float outlier_vertical = 0;
                // The initial sum covers rows -40 to +40 around row 0, wrapping negative indices
                // to the bottom of the image.
                for (int o = -spreading_vertical_half; o <= spreading_vertical_half; o++)
                {
                    int neu = o;
                    if (neu < 0)
                        neu += image_height;
                    else if (neu >= image_height)
                        neu -= image_height;
                    outlier_vertical += lowpassarray[neu];
                }
                brightdiff[0, 0, i] = outlier_vertical / spreading_vertical;
                int deathIndex = -spreading_vertical_half + image_height;
                int newIndex = spreading_vertical_half;
                // The sum slides one row per step by dropping deathIndex and adding newIndex, both
                // wrapped into range, so the filter costs O(height) instead of O(height × window).
                for (int x = 1; x < image_height; x++)
                {
                    deathIndex++;
                    newIndex++;
                    if (deathIndex < 0)
                        deathIndex += image_height;
                    else if (deathIndex >= image_height)
                        deathIndex -= image_height;

                    if (newIndex < 0)
                        newIndex += image_height;
                    else if (newIndex >= image_height)
                        newIndex -= image_height;

                    outlier_vertical -= lowpassarray[deathIndex];
                    outlier_vertical += lowpassarray[newIndex];

                    brightdiff[x, 0, i] = outlier_vertical / spreading_vertical;
                }                
                #endregion lowpass of the first column
                //--------------------------------------------------------------
                #region brightness of the columns

                spreading = 2 * columns[0];
                spreading_half = spreading / 2;
                // The outer medians sit half a window inside the edges. These weights extrapolate
                // them outward along the slope to the neighbouring column. Example for width 1000:
                // 5 / (250 - 5) ≈ 0.02.
                float gewicht0 = (float)spreading_half / (columns[1] - columns[0]);
                float gewicht1 = (float)spreading_half / (columns[split_factor - 1] - columns[split_factor - 2]);

                for (int x = 0; x < image_height; x++)
                {
                    for (int j = 0; j < split_factor; j++)
                    {
                        for (int ii = columns[j] - spreading_half; ii < columns[j] + spreading_half; ii++)
                        {
                            outlier_values_array[ii - columns[j] + spreading_half] = brightnessImage2[x, ii, i];
                        }
                        // The Combsort value of the window's brightnesses in image2 row x is taken
                        // as that column's level.
                        changes[x, j, i] = clsMath.Combsort(outlier_values_array);
                    }
                    changes[x, 0, i] = changes[x, 0, i] - (changes[x, 1, i] - changes[x, 0, i]) * gewicht0; // Erste Interpolation
                    changes[x, split_factor - 1, i] = changes[x, split_factor - 1, i] + (changes[x, split_factor - 1, i] - changes[x, split_factor - 2, i]) * gewicht1; // Letze Interpolation
                    for (int j = 0; j < split_factor; j++)
                    {
                        // Values become last-column level minus column level, so the last column
                        // is 0 and the others give the offset to reach the right edge's level.
                        // Example: levels 100, 110, 120, 130, 140 give 40, 30, 20, 10, 0.
                        changes[x, j, i] = changes[x, j, i] - changes[x, split_factor - 1, i];
                        changes[x, j, i] *= -1;
                    }
                }

                // Smooths the control columns vertically with a 121-row circular window. The last
                // column is left out because it is 0 after the step above.
                spreading_horizontal = 120;
                spreading_horizontal_half = spreading_horizontal / 2;
                float[,] lowpassarray1 = new float[image_height, split_factor];
                for (int j = 0; j < split_factor - 1; j++)
                    for (int x = 0; x < image_height; x++)
                        lowpassarray1[x, j] = changes[x, j, i];

                float outlier_values;
                for (int j = 0; j < split_factor - 1; j++)
                {
                    outlier_values = 0;
                    for (int o = -spreading_horizontal_half; o <= spreading_horizontal_half; o++)
                    {
                        int neu = o;
                        if (neu < 0)
                            neu += image_height;
                        else if (neu >= image_height)
                            neu -= image_height;
                        outlier_values += lowpassarray1[neu, j];
                    }
                    changes[0, j, i] = outlier_values / spreading_horizontal;

                    deathIndex = -spreading_horizontal_half + image_height;
                    newIndex = spreading_horizontal_half;
                    for (int x = 1; x < image_height; x++)
                    {
                        deathIndex++;
                        newIndex++;
                        if (deathIndex < 0)
                            deathIndex += image_height;
                        else if (deathIndex >= image_height)
                            deathIndex -= image_height;

                        if (newIndex < 0)
                            newIndex += image_height;
                        else if (newIndex >= image_height)
                            newIndex -= image_height;

                        outlier_values -= lowpassarray1[deathIndex, j];
                        outlier_values += lowpassarray1[newIndex, j];

                        changes[x, j, i] = outlier_values / spreading_horizontal;
                    }
                }
                #endregion brightness of the columns
            }

            // controll array 
            // "changes"
            if (samplenumber > 1)
            {
                err_Reset = 0;
                for (int x = 0; x < image_height; x++)
                {
                    for (int j = 0; j < split_factor; j++)
                    {
                        if (Math.Abs(changes[x, j, 0] - ochanges[x, j, 0]) > 40f)
                            err_Reset++;
                    }
                }
            }
            // If more than image_height of the height × 5 entries deviate, for example over 1000
            // of 5000, the previous sample's changes are reused instead.
            if (err_Reset > image_height)
                changes = (float[, ,])ochanges.Clone();
            else
                ochanges = changes;
            // Array.Clone copies the floats, so the stored state keeps the pre-adjustment values
            // even though changes is modified in place below.
            m_ochanges = (float[, ,])ochanges.Clone();

            // adapt the column changes to the brightness difference of the first column
            for (int i = 0; i < 3; i++)
                for (int y = 0; y < image_height; y++)
                {
                    // The offset between the first column's interpolated difference and its change
                    // is spread with weight (4 - x)/4. Example: offset 8 adds 8, 6, 4 and 2 to
                    // columns 0 to 3, and nothing to the last column.
                    float offset = (brightdiff[y, 0, i] - changes[y, 0, i]);
                    for (int x = 0; x < split_factor - 1; x++)
                        changes[y, x, i] += (split_factor - 1 - x) * offset / (split_factor - 1);

                    // For channels 1 and 2, column 0 is held within ±10.
                    if (i == 1 || i == 2)
                        changes[y, 0, i] = clsMath.Clamp(changes[y, 0, i], -10f, 10f);

                    // limit the steps between neighbouring columns
                    for (int x = 1; x < split_factor - 1; x++)
                    {
                        if (Math.Abs(changes[y, x, i] - changes[y, x - 1, i]) > max_step)
                            changes[y, x, i] = Math.Sign(changes[y, x, i] - changes[y, x - 1, i]) * max_step + changes[y, x - 1, i];
                    }
                }

            #region Interpolation
                // Outer columns temporarily span pixel 1 to the full width so the ramps below
                // cover every pixel. They are restored afterwards.
                int oldcolumn_0 = columns[0];
                int oldcolumn_NN = columns[split_factor - 1];
                columns[0] = 1;
                columns[split_factor - 1] = image_width;

                for (int i = 0; i < 3; i++)
                    for (int y = 0; y < image_height; y++)
                    {
                        brightdiff[y, 0, i] = changes[y, 0, i];
                        for (int x = 0; x < split_factor - 1; x++)
                        {
                            // Each segment ramps linearly from one control value toward the next
                            // through brightdiff[u] = brightdiff[u-1] - diff, starting from the
                            // column-0 value set just above. The step is divided by columns[1].
                            float diff = (changes[y, x, i] - changes[y, x + 1, i]) / columns[1];
                            int start_x = columns[x];
                            for (int u = start_x; u < columns[x + 1]; u++)
                            {
                                brightdiff[y, u, i] = brightdiff[y, u - 1, i] - diff;
                            }
                        }
                    }
                columns[0] = oldcolumn_0;
                columns[split_factor - 1] = oldcolumn_NN;

                // Applies the full correction field to image2 before any blending happens.
                clsPPImages.m_image2original.ChangeBrightness(brightdiff);
                if (m_config.writeLogFiles)
                {
                    // Dumps the channel-0 correction as a semicolon-separated file named after the
                    // sample number.
                    StreamWriter writer = new StreamWriter(m_config.path + @"\brightness" + samplenumber + ".csv");
                    for (int y = 0; y < image_height; y++)
                    {
                        for (int x = 0; x < image_width; x++)
                        {
                            writer.Write(brightdiff[y, x, 0] + ";");
                        }
                        writer.WriteLine();
                    }
                    writer.Close();
                }
            #endregion
        }

        /// <summary>
        /// capsules the differenct parts
        /// </summary>
        /// <param name="samplenumber">number of the current sample</param>
        /// <returns>translation field for connecting the stripes</returns>
        public PointF[,] CalculateOpticalFlowfield(int samplenumber)
        {
            // start the Stopwatch
            Stopwatch hiPerfTimer = new Stopwatch();
            hiPerfTimer.Start();

            int width = clsPPImages.m_image2original.width;
            int height = clsPPImages.m_image2original.height;

            PointF[] translation = new PointF[height];

            // Yields only the matches that pass the neighbour and probability checks, in template
            // row order.
            tvec[] tvector = VerifyMatching(framesize);

            // Falls back when fewer than a quarter of the templates survive (integer division, so
            // 20 templates need 5). Zero translation is used with two synthetic vectors at rows 50
            // and height - 50, whose brightness is sampled at the nominal overlap position.
            // notranslation is set, and ConnectStripes passes it on to BlendImage.
            if (tvector.Length < m_config.numberofTemplates / 4)
            {
                if (m_config.consoleoutput) Console.WriteLine("NO TRANSLATIONVECTORS CALCULATED!!!!");
                for (int y = 0; y < height;y++)
                {
                    translation[y].X = 0;
                    translation[y].Y=0;
                }
                tvector = new tvec[2];
                tvector[0].yPos = 50;
                tvector[1].yPos = height-50;
                for (int j = 0; j < tvector.Length; j++)
                {
                    tvector[j].vec = new Point (0, 0);

                    Rectangle area1 = new Rectangle(1, tvector[j].yPos, framesize, framesize);
                    Rectangle area2 = new Rectangle(clsPPImages.m_image1original.width - m_config.overlap + 1, tvector[j].yPos, framesize, framesize);
                    tvector[j].brightnessdiff = clsPPImages.m_image1original.GetBrightnessDiff(clsPPImages.m_image2original, area2, area1);
                }
                CalcBrightnessdiff(tvector, translation, framesize, samplenumber);
                m_config.notranslation = true;
            }
            else
            {
                m_config.notranslation = false;
                // With enough matches, the per-row translation comes from the interpolated
                // vectors, and notranslation is cleared.
                translation = InterpolateFirstColumn(tvector);
                CalcBrightnessdiff(tvector, translation, framesize, samplenumber);
            }

            float[] firstcolumn = new float[height];            
            for (int i = 0; i < height; i++)
                firstcolumn[i] = translation[i].X;
            // The median X shift is absorbed into the overlap, and every row keeps only its
            // residual. Example: overlap 100 and median 4.6 give (int) 4, so overlap becomes 96
            // and each X drops by 4.
            float median = clsMath.Combsort(firstcolumn);

            m_config.overlap -= (int)median;
            m_config.WriteToLogfile(m_config.overlap.ToString() + ";");
            float smallestX = float.MaxValue;
            for (int i = 0; i < height; i++)
            {
                translation[i].X -= (int)median;
                if (translation[i].X < smallestX)
                    smallestX = translation[i].X;
            }
            if (m_config.consoleoutput) Console.WriteLine("Overlap = " + m_config.overlap);
            
            // The field needs enough columns for the row with the smallest X. Example: width 200
            // and smallestX -3.5 give diff 203.5 and iDiff 204.
            float diff = width - smallestX;
            int iDiff = (int)Math.Ceiling(diff);
            float skalier = width / diff;
            float deltaStart = (float)width / diff / 2;

            PointF[,] connectTranslation = new PointF[height, iDiff];
            float deltapoint = 0;
            float ypoint = 0;

            // For each row, X sample positions run leftward from the right edge in steps of width
            // / (width - X), so that row's output columns stretch over image2's width. Y shifts
            // linearly from k at the rightmost column to k - translation.Y at column 0.
            for (int k = 0; k < height; k++) // Zeilen
            {
                deltapoint = translation[k].Y / (iDiff - 1);
                diff = width - translation[k].X;
                skalier = (float)width / diff;
                deltaStart = (float)width / diff / 2;

                for (int f = iDiff - 1; f >= 0; f--) // Spalten
                {
                    if (f == iDiff - 1)
                    {
                        connectTranslation[k, f].X = (float)width - 0.5f - deltaStart;
                    }
                    else
                    {
                        connectTranslation[k, f].X = connectTranslation[k, f + 1].X - skalier;
                    }
                   
                    ypoint = k - (float)(iDiff - 1 - f) * deltapoint;
                    // Y positions beyond the image are wrapped once by ±height, matching the
                    // cyclic row handling used in the interpolations.
                    if (ypoint < 0)
                        connectTranslation[k, f].Y = ypoint + (float)height;
                    else if (ypoint > height)
                        connectTranslation[k, f].Y = ypoint - (float)height;
                    else
                        connectTranslation[k, f].Y = ypoint;
                }
            }

            if (m_config.writeLogFiles)
            {
                // Writes the X and Y sampling fields to separate semicolon-separated files, one
                // row per image row.
                StreamWriter writer_X = new StreamWriter(m_config.path + @"\opticalflowX" + samplenumber + ".csv");
                StreamWriter writer_Y = new StreamWriter(m_config.path + @"\opticalflowY" + samplenumber + ".csv");
                for (int k = 0; k < height; k++)
                {
                    for (int f = 0; f < iDiff; f++)
                    {
                        writer_X.Write(connectTranslation[k, f].X + ";");
                        writer_Y.Write(connectTranslation[k, f].Y + ";");
                    }
                    writer_X.WriteLine();
                    writer_Y.WriteLine();
                }
                writer_X.Close();
                writer_Y.Close();
            }            
            
            // stop the Stopwatch
            double elapsed = hiPerfTimer.ElapsedMilliseconds;
            if (m_config.consoleoutput) Console.WriteLine("Time for opticalflow:    {0,4}ms", (int)elapsed);
            m_config.WriteToLogfile((((int)elapsed).ToString() + ";"));

            return connectTranslation;
        }
        #endregion OpticalFlow and Brightnessaendern             
    }
}
