using System.Web.UI;

// The AjaxViewer's client files, served through WebResource.axd/ScriptResource.axd.
[assembly: WebResource("evrilix.ListLabel23.Web.Scripts.ClientControl1.js", "text/javascript")]
[assembly: WebResource("evrilix.ListLabel23.Web.Minified.cloud-carousel.1.0.5.min.js", "text/javascript")]
[assembly: WebResource("evrilix.ListLabel23.Web.Styles.Client.css", "text/css")]

// The tests drive the designer client's HTTP side (configuration parser, remote repository) against the host.
[assembly: System.Runtime.CompilerServices.InternalsVisibleTo("CSharpTests")]
