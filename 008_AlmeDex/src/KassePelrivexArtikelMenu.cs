/*
 * Holds one key-table entry as two strings, Art and Element, which ReadOrdermanArtikelFileMenuCard
 * fills from the second and third space-separated fields of a line.
 */
namespace AlmeDex
{
    public class KassePelrivexArtikelMenu
    {
        private string art;
        private string element;


        public KassePelrivexArtikelMenu(string art, string e)
        {
            this.art = art;
            this.element = e;
        }


        public string Art
        {
            get { return art; }
            set { art = value; }
        }

        public string Element
        {
            get { return element; }
            set { element = value; }
        }
    }
}
