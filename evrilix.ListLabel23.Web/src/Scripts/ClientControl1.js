// Client side of the AjaxViewer control: holds the preview file URL and the page count it is rendered with.
Type.registerNamespace('evrilix.ListLabel23.Web');
evrilix.ListLabel23.Web.ClientControl1 = function (element) {
	evrilix.ListLabel23.Web.ClientControl1.initializeBase(this, [element]);
	this._FileUrl = null;
	this._CountPages = 0;
};
evrilix.ListLabel23.Web.ClientControl1.prototype = {
	get_FileUrl: function () { return this._FileUrl; },
	set_FileUrl: function (value) { this._FileUrl = value; },
	get_CountPages: function () { return this._CountPages; },
	set_CountPages: function (value) { this._CountPages = value; }
};
evrilix.ListLabel23.Web.ClientControl1.registerClass('evrilix.ListLabel23.Web.ClientControl1', Sys.UI.Control);
if (typeof (Sys) !== 'undefined') Sys.Application.notifyScriptLoaded();
