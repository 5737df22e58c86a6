// Stand-in for the Flash player's COM class (ShockwaveFlashObjects.ShockwaveFlash /
// ShockwaveFlashClass, ProgID "ShockwaveFlash.ShockwaveFlash"), which cannot be had here. It holds
// the properties that PowerPoint shapes and the setup use and, like the player, keeps the movie's
// bytes when EmbedMovie is set so that the movie is saved with the presentation.
using System;
using System.IO;

namespace ShockwaveFlashObjects
{
    public interface ShockwaveFlash
    {
        string Movie { get; set; }
        string Base { get; set; }
        string SWRemote { get; set; }
        bool EmbedMovie { get; set; }
        bool Playing { get; set; }
        void LoadMovie(int layer, string url);
        void Play();
        void StopPlay();
    }

    public class ShockwaveFlashClass : ShockwaveFlash
    {
        private string _movie = string.Empty;
        private string _base = string.Empty;
        private string _swRemote = string.Empty;
        private bool _embedMovie;
        private bool _playing = true;

        /// <summary>Folder that relative movie names are read from (the container's document folder).</summary>
        internal Func<string> ContainerFolder;
        /// <summary>Called on every change, so the container knows it has unsaved changes.</summary>
        internal Action Changed;
        /// <summary>The movie's bytes, kept while EmbedMovie is set.</summary>
        internal byte[] EmbeddedMovie;

        public string Movie
        {
            get { return _movie; }
            set
            {
                _movie = value ?? string.Empty;
                if (_embedMovie)
                    EmbeddedMovie = SwfHeader.ReadFile(ResolvedMovie());
                OnChanged();
            }
        }

        public string Base
        {
            get { return _base; }
            set { _base = value ?? string.Empty; OnChanged(); }
        }

        public string SWRemote
        {
            get { return _swRemote; }
            set { _swRemote = value ?? string.Empty; OnChanged(); }
        }

        public bool EmbedMovie
        {
            get { return _embedMovie; }
            set
            {
                _embedMovie = value;
                if (!value)
                    EmbeddedMovie = null;
                else if (EmbeddedMovie == null)
                    EmbeddedMovie = SwfHeader.ReadFile(ResolvedMovie());
                OnChanged();
            }
        }

        public bool Playing
        {
            get { return _playing; }
            set { _playing = value; OnChanged(); }
        }

        /// <summary>Layer 0 replaces the main movie, as the player does; other layers are not kept.</summary>
        public void LoadMovie(int layer, string url)
        {
            if (layer == 0)
                Movie = url;
        }

        public void Play()
        {
            Playing = true;
        }

        public void StopPlay()
        {
            Playing = false;
        }

        /// <summary>The movie file's path, relative names taken from the container's folder.</summary>
        internal string ResolvedMovie()
        {
            string movie = SwfHeader.LocalPath(_movie.Trim());
            if (movie.Length == 0)
                return string.Empty;
            if (Path.IsPathRooted(movie))
                return movie;
            string folder = ContainerFolder != null ? ContainerFolder() : null;
            return string.IsNullOrEmpty(folder) ? Path.GetFullPath(movie) : Path.Combine(SwfHeader.LocalPath(folder), movie);
        }

        /// <summary>The bytes the player plays: the embedded movie, else the movie file.</summary>
        internal byte[] MovieBytes()
        {
            if (_embedMovie && EmbeddedMovie == null)
                EmbeddedMovie = SwfHeader.ReadFile(ResolvedMovie());
            return EmbeddedMovie ?? SwfHeader.ReadFile(ResolvedMovie());
        }

        /// <summary>Sets the saved state without reloading the movie (used when a container is read back).</summary>
        internal void Restore(string movie, string baseUrl, string swRemote, bool embedMovie, bool playing, byte[] embedded)
        {
            _movie = movie ?? string.Empty;
            _base = baseUrl ?? string.Empty;
            _swRemote = swRemote ?? string.Empty;
            _embedMovie = embedMovie;
            _playing = playing;
            EmbeddedMovie = embedMovie ? embedded : null;
        }

        /// <summary>What the player shows: movie name, frame size, and whether it is embedded.</summary>
        internal string Describe()
        {
            string name = _movie.Trim().Length == 0 ? "(no movie)" : Path.GetFileName(SwfHeader.LocalPath(_movie));
            var size = SwfHeader.FrameSize(MovieBytes());
            return name + (size.HasValue ? "  " + size.Value.Width + " x " + size.Value.Height : "  (not readable)")
                + (_embedMovie ? "  embedded" : "  linked");
        }

        private void OnChanged()
        {
            if (Changed != null)
                Changed();
        }
    }
}
