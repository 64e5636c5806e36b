// Stand-in for the DirectX.Capture webcam library, which needs DirectShow and a camera device.
// Its video input devices are named by the environment variable DIRECTX_CAPTURE_DEVICES
// (names separated by ';'; unset or empty means no camera). Each captured frame is a new image
// of FrameSize that shows the device's name and a rising frame number.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

namespace DirectX.Capture
{
    public class Filter
    {
        public Filter(string name)
        {
            Name = name;
        }

        public string Name { get; private set; }
    }

    public class FilterCollection
    {
        readonly List<Filter> filters = new List<Filter>();

        internal FilterCollection(string names)
        {
            foreach (string name in (names ?? "").Split(new[] { ';' }, StringSplitOptions.RemoveEmptyEntries))
                filters.Add(new Filter(name.Trim()));
        }

        public int Count
        {
            get { return filters.Count; }
        }

        public Filter this[int index]
        {
            get { return filters[index]; }
        }
    }

    public class Filters
    {
        public FilterCollection VideoInputDevices = new FilterCollection(Environment.GetEnvironmentVariable("DIRECTX_CAPTURE_DEVICES"));
    }

    public delegate void FrameCapHandler(PictureBox Frame);

    public class Capture
    {
        readonly Filter videoDevice;
        int frameNumber;
        Bitmap current;

        public event FrameCapHandler FrameCaptureComplete;

        public Capture(Filter videoDevice, Filter audioDevice)
        {
            if (videoDevice == null)
                throw new ArgumentException("The video device must be given.", "videoDevice");
            this.videoDevice = videoDevice;
            FrameSize = new Size(320, 240);
        }

        public Control PreviewWindow { get; set; }

        public Size FrameSize { get; set; }

        public void Stop()
        {
        }

        // Lets the device go: no frame is handed on after this.
        public void Dispose()
        {
            Stop();
            FrameCaptureComplete = null;
        }

        Bitmap NewFrame()
        {
            var frame = new Bitmap(FrameSize.Width, FrameSize.Height);
            using (Graphics g = Graphics.FromImage(frame))
            using (var font = new Font(FontFamily.GenericSansSerif, 10))
            {
                g.Clear(Color.DimGray);
                g.DrawString(videoDevice.Name + "\nframe " + frameNumber, font, Brushes.White, 4, 4);
            }
            return frame;
        }

        public void RenderPreview()
        {
            if (current == null)
                current = NewFrame();
            PictureBox box = PreviewWindow as PictureBox;
            if (box != null)
            {
                box.SizeMode = PictureBoxSizeMode.StretchImage;
                box.Image = current;
            }
        }

        public void CaptureFrame()
        {
            frameNumber++;
            current = NewFrame();
            RenderPreview();
            FrameCapHandler handler = FrameCaptureComplete;
            if (handler != null)
                handler(new PictureBox { Image = (Bitmap)current.Clone(), Size = FrameSize });
        }
    }
}
