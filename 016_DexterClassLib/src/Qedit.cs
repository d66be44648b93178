/*
 * Reads a media file's duration, frame rate, stream count and stream media type through a
 * DexterLib MediaDet COM object. The constructor only stores the path, and Open creates the
 * object, so Duration, FrameRate, CurrentStream and AMMedia_Type throw a null reference if read
 * before Open. Close releases the object and clears the field, so a second Close does nothing.
 */
using System;
using System.Runtime.InteropServices;

namespace DexterClassLib
{
    public class Qedit
    {
        private string _filename;
        private DexterLib.MediaDetClass mediaDetector;
        private int _streamCount;

        public Qedit (string fileName)
        {
            _filename = fileName;
        }

        public bool Open ()
        {
            try
            {
                mediaDetector = new DexterLib.MediaDetClass ();
                mediaDetector.Filename = _filename; // use COM object
                // The count is read once here and cached, so StreamCount stays 0 until Open
                // succeeds.
                _streamCount = mediaDetector.OutputStreams;
                return true;
            }
            catch (Exception e)
            {
                // If setting Filename throws, the field still holds the new object, and Close will
                // still release it.
                Console.WriteLine (e.Message);
                return false;
            }
        }

        public double Duration
        {
            get { return mediaDetector.StreamLength; }
        }

        public double FrameRate
        {
            get { return mediaDetector.FrameRate; }
        }

        public int StreamCount
        {
            get { return _streamCount; }
        }

        public int CurrentStream
        {
            // Duration, FrameRate and AMMedia_Type report on the stream selected here.
            get { return mediaDetector.CurrentStream; }
            set { mediaDetector.CurrentStream = value; }
        }

        //Return null if getamtype fails.
        public object AMMedia_Type
        {
            get 
            {
                try
                {
                    return mediaDetector.StreamMediaType;
                }
                catch (COMException)
                {
                    return null;
                }
            }
        }



        public void Close ()
        {
            if (mediaDetector != null)
            {
                // Releasing here frees the COM object at once instead of waiting for garbage
                // collection.
                Marshal.ReleaseComObject (mediaDetector);
                mediaDetector = null;
            }
        }


    }
}
