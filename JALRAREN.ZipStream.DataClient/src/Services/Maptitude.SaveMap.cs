/*
 * Draws a short polyline at the given location on the current map, zooms the map scope around it
 * and saves the map as a PNG in C:\temp under a random five-letter name. Any exception is caught
 * and ignored, and the file name is not returned.
 */
using System;
using System.Drawing;
using System.IO;
using JALRAREN.Common.Helpers;
using JALRAREN.Data.Entities.ZipStream.Maptitude;
using JaldeLio;

namespace JALRAREN.ZipStream.DataClient.Services
{
    public partial class Maptitude : IDisposable
    {
		public void SaveMap (Location location)
		{
			// The generated name is used for the image file in the output folder.
			String fileName = StringHelper.GenerateRandom (5, "qwertyuiopasdfghjklzxcvbnm");
			try
			{
				LoadMaptitudePreferences (true); //loads app if not already running
				// Degrees are scaled to integer millionths, so longitude -97.5 becomes -97500000.
				// Both points are the same coordinate.
				Object[] points = { dk.Coord ((int)(location.Longitude * 1000000), (int)(location.Latitude * 1000000)),
					dk.Coord ((int)(location.Longitude * 1000000), (int)(location.Latitude * 1000000))
				};
				String mapName = dk.GetMap ();
				OptionsArray attr = new OptionsArray ();
				attr["Points"] = points;
				attr["Line Color"] = dk.ColorRGB (0xffff, 0x8000, 00);
				Object[] lineStyles = dk.Macro ("G30 setup line styles");
				attr["Line Style"] = lineStyles[1];
				attr["Line Width"] = 8;
				dk.AddAnnotation ("Map|" + mapName, "Polyline", attr);
				dynamic linecol = dk.GetArrayScope (points);
				// Each side grows by 5%, so a width of 10 becomes 10.5.
				linecol.Width = linecol.Width * 1.05;
				linecol.Height = linecol.Height * 1.05;
				dk.SetMapScope (mapName, linecol);
				dk.RedrawMap (mapName);
				// Has no effect if the folder already exists.
				Directory.CreateDirectory ("C:\\temp");
				String outFilePath = Path.Combine ("C:\\temp", fileName + ".png");
				string outFileType = "PNG";
				dk.SaveMapToImage (mapName, outFilePath, outFileType, null);
			}
			catch
			{
			}
		}
    }
}
