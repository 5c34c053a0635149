using System.Collections.Generic;

namespace AddOnInterface
{
    // What a host sets on an add-on and calls to hand it an order: main parameters and item lines
    // as "Key=Value" text; sendData returns success and the add-on's message in retMessage.
    public interface IAddOn
    {
        string WebShopUrl { get; set; }
        int StartBrowser { get; set; }
        string MainParams { get; set; }
        string ItemParams { get; set; }
        bool sendData(string mainParams, List<string> items, ref string retMessage);
    }
}
