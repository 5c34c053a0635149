/*
 * Serves one preview page of a print preview file as an image, with the page and file chosen from
 * the request path and the display settings read from the application cache. ProcessRequest parses
 * the path, looks up the file name by key, and takes the page bitmap from a single preview file
 * shared by all requests under a lock. It then fits the bitmap to a box derived from the cached
 * width and height, and either scales it or also draws a fading reflection. The result is encoded
 * into a memory stream and written to the response.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.IO;
using System.Web;
using System.Web.SessionState;
using System.Web.UI.WebControls;

namespace evrilix.ListLabel23.Web {
  //--------------------------------------------------------------------
  public class AjaxViewerFileHandler : IHttpHandler, IRequiresSessionState {
    /// <summary>
    /// Lock object that serializes every request's access to the shared previewFile.
    /// </summary>
    private static object criticalSection = new object();
    /// <summary>
    /// The one open preview file, kept across requests; it is replaced whenever a request names a
    /// different file.
    /// </summary>
    private static PreviewFile previewFile = null;
    /// <summary>
    /// Returning true lets ASP.NET reuse one instance, so all shared state lives in the static
    /// fields.
    /// </summary>
    public bool IsReusable {
      get {
        return true;
      }
    }

    // Helper methods...
    protected static System.Drawing.Size CalcThumbImageSize(Int32 origWidth, Int32 origHeight, Size thumbMaxSize)
    {
      // Scales proportionally so the longer side fills its limit; e.g. 800x600 into 300x300 gives
      // factor 0.375 and 300x225, while 600x800 gives 225x300.
      double newWidth = Convert.ToDouble(thumbMaxSize.Width);
      double newHeight = Convert.ToDouble(thumbMaxSize.Height);
      
      double decFactor = 0;
      // Square images take the else branch and are fitted by height.
      if (origWidth > origHeight)
      {
        decFactor = newWidth / origWidth;
        newHeight = origHeight * decFactor;
      }
      else
      {
        decFactor = newHeight / origHeight;
        newWidth = origWidth * decFactor;
      }      
      return new Size(Convert.ToInt32(newWidth), Convert.ToInt32(newHeight));
    }

    protected static Bitmap ResizeImage(Bitmap image, int width, int height, bool bLowQuality){
      Bitmap newImage = new Bitmap(width, height);

      // If drawing throws, the blank bitmap of the requested size is returned anyway.
      try {
        using (Graphics g = Graphics.FromImage(newImage)) 
        {
          // do we need high quality?
          g.CompositingQuality = (bLowQuality)?CompositingQuality.HighSpeed:CompositingQuality.HighQuality;
          g.InterpolationMode  = (bLowQuality)?InterpolationMode.Low:InterpolationMode.High;
          g.SmoothingMode      = (bLowQuality)?SmoothingMode.HighSpeed:SmoothingMode.HighQuality;

          g.DrawImage(image, 0, 0, newImage.Width, newImage.Height);
        }
      }
      catch (Exception) {}
      return newImage;
    }

    protected static System.Drawing.Image DrawReflection( System.Drawing.Image image, Color backgroundColor, int reflectivity)
    {
      // The result is taller by reflectivity/255 of the source; e.g. height 255 with reflectivity
      // 70 gives 325.
      int thumbnailHeight = ((int)(image.Height + ((image.Height) * (reflectivity / 255f))));
      
      Bitmap returnImage = new Bitmap( image.Width, thumbnailHeight, System.Drawing.Imaging.PixelFormat.Format24bppRgb);
      returnImage.SetResolution( image.HorizontalResolution, image.VerticalResolution);
      
      try {  
        using (Graphics g = Graphics.FromImage(returnImage))
        {
          g.Clear(backgroundColor);
          g.DrawImage( image, new Point(0, 0));
          g.InterpolationMode = InterpolationMode.HighQualityBicubic;
          
          System.Drawing.Rectangle targetRectangle = new System.Drawing.Rectangle( 0, image.Size.Height, image.Size.Width, image.Size.Height);
          // Height of the bottom band that gets mirrored, 70 rows in the same example.
          int slice = (image.Height * reflectivity / 255);
          System.Drawing.Image reflectedPart = new Bitmap( image.Width, slice);
          
          using (Graphics gReflection = Graphics.FromImage(reflectedPart))
          {
            gReflection.DrawImage(image, new Rectangle(0, 0, reflectedPart.Width, reflectedPart.Height), 0, image.Height - reflectedPart.Height, reflectedPart.Width, reflectedPart.Height, GraphicsUnit.Pixel);
          }  
          // Flips the copied band top to bottom so it reads as a mirror image below the original.
          reflectedPart.RotateFlip(RotateFlipType.Rotate180FlipX);
          
          System.Drawing.Rectangle myRectangle = new System.Drawing.Rectangle( targetRectangle.X, targetRectangle.Y, targetRectangle.Width, targetRectangle.Height *reflectivity / 255);
          
          g.DrawImage( reflectedPart, myRectangle);
          reflectedPart.Dispose();
          
          // At 90 degrees the gradient runs downward, from background at alpha 255-70=185 to
          // opaque background, so the reflection fades out.
          LinearGradientBrush brush = new LinearGradientBrush( myRectangle, 
                                                               Color.FromArgb(255 - reflectivity, backgroundColor), 
                                                               backgroundColor,
                                                               90.0f,
                                                               false);
          
          g.FillRectangle(brush, myRectangle);            
          brush.Dispose();
        }
      }
      catch (Exception) {}
      return returnImage;
    }
    
    // Implementation of the IHttpHandler's function.
    public void ProcessRequest( HttpContext context){      
      // A path such as "/llpage_<key>_3.png" drops its leading slash and is split on '_': part 1
      // is the cache key of the file name, and part 2 before the dot is the page number.
      string fullFileName = context.Request.FilePath.Substring(1);
      string[] fileNameParts =  fullFileName.Split('_');
      string guid =  fileNameParts[1];
      string id = fileNameParts[2].Split('.')[0];
      
      string filename =  context.Cache[guid].ToString();
      
      Bitmap img;
      
      int page = Convert.ToInt32(id);
	    Unit width = (Unit)context.Cache["Width"];
	    Unit height = (Unit)context.Cache["Height"];      
      
      lock (criticalSection) 
      {
        if (previewFile == null){
          previewFile = new PreviewFile(filename, true);
        }

        if (string.Compare(previewFile.Filename, filename, true) != 0) {
          previewFile = new PreviewFile(filename, true);
        }

        // Renders the page at the smaller of the cached width and height, inside the lock because
        // the preview file is shared.
        img = previewFile[page].GetBitmap(System.Math.Min(Convert.ToInt32(width.Value), Convert.ToInt32(height.Value)));
        int totalPages = previewFile.Count;
      }

      bool bUseCache = true;      
      System.IO.MemoryStream outputStream = new System.IO.MemoryStream();
     
      // While bUseCache is true, cacheFile stays empty and all output goes to outputStream.
      string cacheFile = bUseCache ? string.Empty : System.IO.Path.GetTempPath() + fullFileName;      
      bool bUseHighQuality = false;
      bool bDrawReflection = (bool)context.Cache["Reflection"];

      bool bUseLowQuality = true;
      bool bCarousel      = false;

      // A first part containing "llpagex" selects carousel output, which has no reflection and
      // uses high quality scaling.
      if (fileNameParts[0].Contains("llpagex")){
        bCarousel      = true;
        bDrawReflection = false;
        bUseLowQuality  = false;
      }

      try
      {
        // Because bUseCache is true, this block always runs.
        if (bUseCache || !File.Exists(cacheFile)){          
          object mode = context.Cache["Mode"];
          System.Drawing.Size maxImageSize;

          if (bCarousel){
            // E.g. width 800 and height 600 give a box of 790x580 here, 380x290 in "Caroussel"
            // mode, and 666x504 by default, with 800*6/7 rounded to 686.
            maxImageSize = new Size(Convert.ToInt32(width.Value)-10, Convert.ToInt32(height.Value)-20);
          } else if (mode.ToString() == "Caroussel"){
            maxImageSize = new Size(Convert.ToInt32(width.Value/2)-20, Convert.ToInt32(height.Value/2)-10);
          }
          else{
            maxImageSize = new Size(Convert.ToInt32(width.Value*6/7)-20, Convert.ToInt32(height.Value*6/7)-10);                        
          }
          
          // Calculate the image's size that can fit the surface we have...
          System.Drawing.Size imageSize = CalcThumbImageSize( img.Size.Width, img.Size.Height, maxImageSize);
          
          if (!bDrawReflection){            
            // Resize the image to the specified size.
            if (bUseCache){
              using (Bitmap resized = ResizeImage( img, imageSize.Width, imageSize.Height, bUseLowQuality))
                resized.Save(outputStream, System.Drawing.Imaging.ImageFormat.Png);
            } else {
              using (Bitmap resized = ResizeImage( img, imageSize.Width, imageSize.Height, bUseLowQuality))
                resized.Save(cacheFile, System.Drawing.Imaging.ImageFormat.Png);
            }
          }
          else{
            // The background colour both fills the reflection area and tints its gradient.
            Color bgColor = (Color)context.Cache["BgColor"];
            if (bUseCache){
              using (Bitmap resized = ResizeImage( img, imageSize.Width, imageSize.Height, bUseLowQuality))
              using (System.Drawing.Image reflected = DrawReflection( resized, bgColor, 70))
                reflected.Save(outputStream, bUseHighQuality?ImageFormat.Png:ImageFormat.Jpeg);
            } else {
              using (Bitmap resized = ResizeImage( img, imageSize.Width, imageSize.Height, bUseLowQuality))
              using (System.Drawing.Image reflected = DrawReflection( resized, bgColor, 70))
                reflected.Save(cacheFile, bUseHighQuality?ImageFormat.Png:ImageFormat.Jpeg);
            }
          }
          // Free image instance...
          img.Dispose();
        }
      }
      catch (System.Exception e)
      {
        // Errors are swallowed, so the response below is still sent with whatever the stream
        // holds.
        string s = e.Message;
      }

      context.Response.Clear();      
      context.Response.ContentType = bUseHighQuality?"image/png":"image/jpeg";

      if (!bUseCache){        
        // Only the file path sends a last-modified time and allows private caching.
        context.Response.Cache.SetLastModified( File.GetLastWriteTime(cacheFile));
        context.Response.Cache.SetCacheability( HttpCacheability.Private);                
      } else {
        // Set some headers information for caching...
        context.Response.Cache.SetCacheability( HttpCacheability.NoCache);                
      }

      if (bUseCache)
        outputStream.WriteTo(context.Response.OutputStream);
      else {       
        if (File.Exists(cacheFile)){      
          context.Response.WriteFile(cacheFile);        
        }
      }

      // Ends the response so nothing further is appended to the image bytes.
      context.Response.End();         
  }   
}
}
