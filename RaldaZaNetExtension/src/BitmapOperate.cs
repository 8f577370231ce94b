/*
 * Makes in-place pixel edits and a perceptual comparison for System.Drawing bitmaps, all using the
 * grey value 0.3R + 0.59G + 0.11B. Binarization and ConvertToGreySacle overwrite the caller's
 * bitmap pixel by pixel. CalcSimilarityByAHash passes each image through CalcAverageHash, which
 * shrinks it with Resize to 16x16 and makes a 256-character average hash, then scores how many
 * hash positions agree.
 */
namespace RaldaZa.NetExtension
{
    using System.Drawing;
    using System.Runtime.CompilerServices;
    using System.Text;

    public static class BitmapOperate
    {
        /// <summary>
        /// Grey values strictly above greyThreshold become white and all others become black. For
        /// example, (100,100,100) has grey 100, so it turns black when the threshold is 100.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static void Binarization(Bitmap bmSource, int greyThreshold)
        {
            int nPixel = 0;
            for (int j = 0; j < bmSource.Width; j++)
            {
                for (int i = 0; i < bmSource.Height; i++)
                {
                    Color col = bmSource.GetPixel(j, i);
                    nPixel = System.Convert.ToInt32(col.R * 0.3 + col.G * 0.59 + col.B * 0.11);
                    if (nPixel > greyThreshold)
                        bmSource.SetPixel(j, i, Color.FromArgb(255, 255, 255));
                    else
                        bmSource.SetPixel(j, i, Color.FromArgb(0, 0, 0));
                }
            }
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public static double CalcSimilarityByAHash(Bitmap bitmap1, Bitmap bitmap2)
        {
            string hashCode1 = CalcAverageHash(bitmap1);
            string hashCode2 = CalcAverageHash(bitmap2);
            double differentBits = 0;
            // Both hashes always have 256 characters, so indexing hashCode2 by hashCode1's length
            // stays in range.
            for (int i = 0; i < hashCode1.Length; i++)
            {
                if (hashCode1[i] != hashCode2[i])
                {
                    differentBits++;
                }
            }
            // Gives the share of matching positions, from 0 to 1. With 56 of 256 positions
            // differing, the result is (256 - 56) / 256 = 0.78125.
            return (hashCode1.Length - differentBits) / hashCode1.Length;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public static string CalcAverageHash(Bitmap bitmap)
        {
            int total = 0;
            int width = 16, height = 16;
            int[,] pixelGray = new int[width, height];
            // Scaling to 16x16 first keeps the hash length fixed at 256, whatever the source size.
            Bitmap image = Resize(bitmap, width, height);
            for (int i = 0; i < width; i++)
            {
                for (int j = 0; j < height; j++)
                {
                    Color pixel = image.GetPixel(i, j);
                    pixelGray[i, j] = System.Convert.ToInt32(pixel.R * 0.3 + pixel.G * 0.59 + pixel.B * 0.11);
                    total += pixelGray[i, j];
                }
            }
            double aver = total / System.Math.Pow(width, 2.0);//计算出基准像素点,其实就是计算出来整张图片的灰度平均值
            StringBuilder sb = new StringBuilder();
            // foreach walks the 2D array with the last index changing fastest, so the bits run
            // through every y for x = 0, then every y for x = 1, and so on.
            foreach (int v in pixelGray)
            {
                sb.Append(v > aver ? "1" : "0");
            }

            return sb.ToString();
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public static void ConvertToGreySacle(Bitmap bmSource)
        {
            int grey = 0;
            for (var width = 0; width < bmSource.Width; width++)
            {
                for (var height = 0; height < bmSource.Height; height++)
                {
                    Color pixel = bmSource.GetPixel(width, height);
                    grey = System.Convert.ToInt32(pixel.R * 0.3 + pixel.G * 0.59 + pixel.B * 0.11);
                    bmSource.SetPixel(width, height, Color.FromArgb(grey, grey, grey));
                }
            }
        }

        /// <summary>
        /// The whole source is stretched to width by height without keeping its aspect ratio.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static Bitmap Resize(Bitmap bmSource, int width, int height)
        {
            Bitmap result = new Bitmap(width, height);
            Graphics g = Graphics.FromImage(result);
            g.DrawImage(bmSource, new Rectangle(0, 0, width, height), new Rectangle(0, 0, bmSource.Width, bmSource.Height), GraphicsUnit.Pixel);
            return result;
        }
    }
}
