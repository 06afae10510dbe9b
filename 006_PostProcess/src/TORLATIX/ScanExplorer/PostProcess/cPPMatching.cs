/*
 * Holds one template-matching record: the template rectangle, the area searched, the rectangle
 * where the template was found, a translation vector and a match probability. Callers fill the
 * rectangles and vector through the Create methods and set the probability directly.
 * IsCorrectMatch then judges the found X position against a median and two neighbouring matches,
 * using thresholds from the config passed to the constructor.
 */
using System;
using System.Drawing;

namespace TORLATIX.ScanExplorer.PostProcess {
    class cPPMatching {
        private Rectangle m_template;
        private Rectangle m_searcharea;
        private Rectangle m_searchresult;
        private Point m_translationvector;
        /// <summary>
        /// Public field, set directly by callers; IsCorrectMatch compares it with the configured
        /// probability limit.
        /// </summary>
        public float m_probability;
        private clsPPConfigParams m_config;

        public Rectangle template {
            get { return m_template; }
        }
        public Rectangle searcharea {
            get { return m_searcharea; }
        }
        public Rectangle searchresult {
            get { return m_searchresult; }
            set { m_searchresult = value; }
        }
        public Point translationvector  {
            get { return m_translationvector; }
        }

        public cPPMatching(clsPPConfigParams config) {
            m_config = config;
        }

        /// <summary>
        /// True only when the probability strictly exceeds the configured limit, the result X is
        /// within deviationglobal of median, and it is within deviationlocal of either left's or
        /// right's result X. With median 100 and deviationglobal 10, X 109 passes and X 110 fails.
        /// Left and right are read only when the first two checks pass.
        /// </summary>
        public bool IsCorrectMatch(int median, cPPMatching left, cPPMatching right)
        {
            if (m_probability > m_config.probability && //matchings must have a probability
                Math.Abs(m_searchresult.X - median) < m_config.deviationglobal &&
                 (Math.Abs(left.searchresult.X - m_searchresult.X) < m_config.deviationlocal || //the location deviation to the top and the bottom matching must be small
                  Math.Abs(m_searchresult.X - right.searchresult.X) < m_config.deviationlocal))
                return true;
            else
                return false;
            
        }

        public void CreateTemplate(int x, int y, int width, int height) {
            this.m_template = new Rectangle(x, y, width, height);
        }
        public void CreateSearcharea(int x, int y, int width, int height) {
            this.m_searcharea = new Rectangle(x, y, width, height);
        }
        public void CreateSearchresult(int x, int y, int width, int height) {
            this.m_searchresult = new Rectangle(x, y, width, height);
        }
        public void CreateTranslationvector(int x, int y) {
            m_translationvector = new Point(x, y);
        }
    }
}
