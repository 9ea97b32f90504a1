/*
 * Load cuts the name at its first period, so "logo.v2.jpg" becomes "logo", looks that name up in
 * the resources and re-encodes the image as PNG bytes.
 */
namespace BusinessObjects.service
{
    using System.Drawing;
    using System.Drawing.Imaging;
    using System.IO;

    public class ImageLoader
    {
        public byte[] Load(string imageName)
        {
            if (imageName.Contains("."))
            {
                var indexOfPeriodInTheFilename = imageName.IndexOf(".");
                imageName = imageName.Remove(indexOfPeriodInTheFilename);
            }

            var image = (Image)Properties.Resources.ResourceManager.GetObject(imageName);
            var ms = new MemoryStream();

            // Converte a imagem para PNG
            image.Save(ms, ImageFormat.Png);

            return ms.ToArray();
        }
    }
}
