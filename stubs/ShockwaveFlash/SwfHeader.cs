// Stand-in for the Flash player (which cannot be had here): reads what the player shows of a movie
// without playing it, the frame size from the SWF header. "FWS" movies are plain; "CWS" movies are
// zlib-compressed after the first 8 bytes (2-byte zlib header, then deflate data).
using System;
using System.IO;
using System.IO.Compression;

namespace ShockwaveFlashObjects
{
    internal static class SwfHeader
    {
        /// <summary>Frame size in pixels, or null when the bytes are not a readable FWS/CWS movie.</summary>
        internal static System.Drawing.Size? FrameSize(byte[] movie)
        {
            if (movie == null || movie.Length < 9 || movie[1] != 'W' || movie[2] != 'S')
                return null;
            byte[] body;
            if (movie[0] == 'F')
            {
                body = new byte[movie.Length - 8];
                Array.Copy(movie, 8, body, 0, body.Length);
            }
            else if (movie[0] == 'C' && movie.Length > 10)
            {
                try
                {
                    using (var inflate = new DeflateStream(new MemoryStream(movie, 10, movie.Length - 10), CompressionMode.Decompress))
                    {
                        body = new byte[17];
                        int read = 0, n;
                        while (read < body.Length && (n = inflate.Read(body, read, body.Length - read)) > 0)
                            read += n;
                        if (read < body.Length)
                            Array.Resize(ref body, read);
                    }
                }
                catch (InvalidDataException)
                {
                    return null;
                }
            }
            else
                return null;

            // RECT: 5 bits Nbits, then Xmin, Xmax, Ymin, Ymax of Nbits signed bits each, in twips.
            if (body.Length < 1)
                return null;
            int nbits = body[0] >> 3;
            if ((5 + 4 * nbits + 7) / 8 > body.Length)
                return null;
            int bit = 5;
            int[] v = new int[4];
            for (int i = 0; i < 4; i++)
            {
                int value = 0;
                for (int b = 0; b < nbits; b++, bit++)
                    value = (value << 1) | ((body[bit >> 3] >> (7 - (bit & 7))) & 1);
                if (nbits > 0 && (value & (1 << (nbits - 1))) != 0)
                    value -= 1 << nbits;
                v[i] = value;
            }
            return new System.Drawing.Size((v[1] - v[0]) / 20, (v[3] - v[2]) / 20);
        }

        /// <summary>The bytes of a movie file, or null when it cannot be read.</summary>
        internal static byte[] ReadFile(string path)
        {
            try
            {
                return File.Exists(path) ? File.ReadAllBytes(path) : null;
            }
            catch (IOException)
            {
                return null;
            }
            catch (UnauthorizedAccessException)
            {
                return null;
            }
        }

        /// <summary>Windows paths (backslashes) as the host file system takes them.</summary>
        internal static string LocalPath(string path)
        {
            if (path == null)
                return null;
            return Path.DirectorySeparatorChar == '/' ? path.Replace('\\', '/') : path;
        }
    }
}
