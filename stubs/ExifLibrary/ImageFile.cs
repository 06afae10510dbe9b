// Stand-in for ExifLibrary: the members 027's pipeline report calls (ImageFile.FromFile, Properties,
// TryGetValue with ExifTag.ImageDescription and ExifTag.ImageUniqueID, ExifProperty.Value). The tags
// are read from the image's EXIF block through System.Drawing's property items.
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.Text;

namespace ExifLibrary
{
    /// <summary>EXIF tags, numbered by their tag IDs.</summary>
    public enum ExifTag
    {
        ImageDescription = 0x010E,
        ImageUniqueID = 0xA420,
    }

    /// <summary>One EXIF property: its tag and its value (text for ASCII tags).</summary>
    public class ExifProperty
    {
        public ExifProperty(ExifTag tag, object value) { Tag = tag; Value = value; }
        public ExifTag Tag { get; }
        public object Value { get; }
        public override string ToString() => Value?.ToString() ?? "";
    }

    /// <summary>The EXIF properties of an image, by tag.</summary>
    public class ExifPropertyCollection
    {
        private readonly Dictionary<ExifTag, ExifProperty> _items = new Dictionary<ExifTag, ExifProperty>();
        internal void Add(ExifProperty p) => _items[p.Tag] = p;
        public int Count => _items.Count;
        public bool TryGetValue(ExifTag key, out ExifProperty value) => _items.TryGetValue(key, out value);
    }

    /// <summary>An image file and the EXIF properties read from it.</summary>
    public class ImageFile
    {
        public ExifPropertyCollection Properties { get; } = new ExifPropertyCollection();

        public static ImageFile FromFile(string filename)
        {
            var file = new ImageFile();
            using (Image img = Image.FromFile(filename))
            {
                foreach (PropertyItem item in img.PropertyItems)
                {
                    if (item.Id != (int)ExifTag.ImageDescription && item.Id != (int)ExifTag.ImageUniqueID) continue;
                    // Both are ASCII tags: NUL-terminated text.
                    string text = item.Value == null ? "" : Encoding.ASCII.GetString(item.Value).TrimEnd('\0');
                    file.Properties.Add(new ExifProperty((ExifTag)item.Id, text));
                }
            }
            return file;
        }
    }
}
