/*
 * Finds a cover image for a song over HTTP. It first searches a store's audio catalogue by artist
 * and album and takes the first product picture found. If that gives nothing, it runs an image
 * search and takes the first .jpg link. Any exception is logged, and whatever image was found so
 * far is returned, so callers get null when nothing is found.
 */
using Microsoft.VisualBasic;
using System;
using System.Text.RegularExpressions;
using System.Drawing;

namespace DomotixDeezer2
{
    public class cls_cover
    {

        public cls_cover()
        {
        }

        public static Image get_cover(string e_artist, string e_album, string e_title)
        {

            Image o_image = null;
            Match o_match = null;
            string t_regex = null;
            Regex o_regex = null;
            string t_url = null;
            string t_html = null;
            string t_tag = null;
            int i_fin = 0;
            string t_title = null;
            // Everything below sits in one try, so a failed request, or a null title in the
            // fallback, ends the search with the image found so far.
            try
            {
                // Artist and album are escaped for the query, joined by a literal space.
                t_url = "http://www3.fnac.com/search/quick.do?text=" + Uri.EscapeDataString(e_artist ?? "") + " " + Uri.EscapeDataString(e_album ?? "") + "+&category=audio";
                t_html = DomotixTools.cls_http.get_url(t_url);
                //'rechercher la premiere image
                t_regex = "http://multimedia.fnac.com/multimedia/images_produits/([^/]*)/(\\d)/(\\d)/(\\d)/(\\d\\d\\d\\d\\d\\d\\d\\d\\d\\d\\d\\d\\d)....";
                o_regex = new Regex(t_regex, RegexOptions.IgnoreCase);
                o_match = o_regex.Match(t_html);
                if (o_match.Success == true)
                {
                    // Group 0 is the whole link. The pattern needs a 13-digit number after three
                    // single-digit folders, so only product picture links match.
                    t_tag = o_match.Groups[0].Value;
                    // Turns the link into its jpg, zoomed form: the extension is renamed and each
                    // known size folder is mapped to the zoom folder.
                    t_tag = t_tag.Replace("gif", "jpg").Replace("/petites/", "/ZoomPE/").Replace("/grandes/", "/ZoomPE/").Replace("/grandes110/", "/ZoomPE/");
                    o_image = DomotixTools.cls_http.get_picture(t_tag, false);
                }

                if (Information.IsNothing(o_image))
                {
                    // The image search uses artist and album when either is non-empty; only when
                    // both are empty does it fall back to the title.
                    if (!string.IsNullOrEmpty(e_artist) | !string.IsNullOrEmpty(e_album))
                    {
                        t_url = "http://images.google.fr/images?q=" + Uri.EscapeDataString(e_artist ?? "") + "+" + Uri.EscapeDataString(e_album ?? "") + "&svnum=10&hl=fr&lr=&sa=G&imgsz=large|xlarge";
                    }
                    else
                    {
                        t_title = e_title;
                        // Cuts the title at its first dot, so "song.mp3" becomes "song". A dot at
                        // index 0 is left alone.
                        if (t_title.IndexOf(".") > 0)
                        {
                            t_title = t_title.Substring(0, t_title.IndexOf("."));
                        }
                        t_url = "http://images.google.fr/images?q=cd " + Uri.EscapeDataString(t_title) + "&svnum=10&hl=fr&lr=&sa=G&imgsz=large|xlarge";
                    }
                    t_html = DomotixTools.cls_http.get_url(t_url);

                    //'rechercher la premiere image
                    t_regex = "http([^\"]*).jpg";
                    o_regex = new Regex(t_regex, RegexOptions.IgnoreCase);
                    o_match = o_regex.Match(t_html);
                    if (o_match.Success == true)
                    {
                        t_tag = o_match.Groups[0].Value;
                        // The greedy match can run past the first jpg up to the next quote, so the
                        // link is cut right after its first ".jpg".
                        i_fin = t_tag.IndexOf(".jpg", StringComparison.OrdinalIgnoreCase) + 4;
                        t_tag = t_tag.Substring(0, i_fin);
                        o_image = DomotixTools.cls_http.get_picture(t_tag, false);
                    }
                }
            }
            catch (Exception ex)
            {
                ZalviVo.cls_log.log(ZalviVo.cls_log.enum_log_criticity.error, "Erreur lors de la récupération de l'image: " + ex.Message);
            }
            return o_image;
        }

    }
}
