/*
 * Song record with public fields; ToString gives "artist - title(album)", with no space before the
 * parenthesis.
 */
namespace DomotixDeezer2
{
    public class cls_song
    {
        public int id;
        public string artist;
        public string title;
        public string album;

        public cls_song()
        {
        }

        public override string ToString()
        {
            return artist + " - " + title + "(" + album + ")";
        }
    }
}
