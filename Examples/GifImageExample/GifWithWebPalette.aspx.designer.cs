namespace GifImage_Example
{
    public partial class GifWithWebPaletteExample
    {
        protected global::System.Web.UI.HtmlControls.HtmlForm form1;

        protected global::System.Web.UI.WebControls.Image RasterizerOutput;
    }
}
