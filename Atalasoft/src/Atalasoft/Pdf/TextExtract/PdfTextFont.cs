/*
 * Holds a text font's name, ascent and descent as read-only values set once through an internal
 * constructor.
 */
namespace Atalasoft.Pdf.TextExtract {
    public class PdfTextFont {
        string name;
        int ascent, descent;

        public string Name {
            get { return name; }
        }
        public int Ascent {
            get { return ascent; }
        }
        public int Descent {
            get { return descent; }
        }

        internal PdfTextFont(string namestr, int asc, int desc) {
            name = namestr;
            ascent = asc;
            descent = desc;
        }
    }
}
