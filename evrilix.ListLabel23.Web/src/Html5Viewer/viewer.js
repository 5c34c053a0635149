/* HTML5 viewer: loads the pages of its instance from the Html5Viewer controller, pages, exports and reprints with report parameters */
(function (v) {
	var api = v.getAttribute('data-api'), id = v.getAttribute('data-instance'), page = 1, count = -1;
	var q = function (s) { return v.querySelector(s); };
	function url(action, args) { return api + action + '?instanceId=' + id + (args || ''); }
	function call(method, action, args, body, done) {
		var x = new XMLHttpRequest();
		x.open(method, url(action, args));
		if (body !== undefined) x.setRequestHeader('Content-Type', 'application/x-www-form-urlencoded');
		x.onload = function () { done(x); };
		x.send(body === undefined ? null : '=' + encodeURIComponent(body));
	}
	function info() { q('.ll-info').textContent = page + ' / ' + (count < 0 ? '?' : count); }
	function showPage(x) {
		if (x.status == 410) { q('.ll-page').textContent = 'Gone'; return; }
		q('.ll-page').innerHTML = x.responseText;
		call('GET', 'PageCount', '', undefined, function (c) {
			var n = JSON.parse(c.responseText);
			count = n.charAt(0) == '_' ? +n.substring(1) : -1;
			info();
		});
	}
	function go(n) {
		if (n < 1 || (count > 0 && n > count)) return;
		page = n;
		call('GET', 'Page', '&pageNum=' + n + '&isBack=false', undefined, showPage);
	}
	function params() {
		var p = {};
		[].forEach.call(q('.ll-params').querySelectorAll('.RpControl'), function (c) { var i = c.querySelector('select,input[type=text]'); if (i) p[c.getAttribute('data-rp-guid')] = i.value; });
		call('POST', 'TriggerPrint', '&data=&pageNum=1&isDrillDown=false', JSON.stringify(p), function (x) { page = 1; showPage(x); });
	}
	q('.ll-toolbar').onclick = function (e) {
		switch (e.target.getAttribute('data-go')) {
			case 'first': go(1); break;
			case 'prev': go(page - 1); break;
			case 'next': go(page + 1); break;
			case 'last': go(count); break;
			case 'export':
				var f = q('.ll-format').value;
				call('GET', 'TriggerExport', '&target=' + f + '&data=', undefined, function () { window.location = url('Download', '&target=' + f); });
				break;
			case 'params':
				var panel = q('.ll-params');
				call('GET', 'InitReportParameters', '', undefined, function (x) {
					panel.innerHTML = x.responseText + '<button class="ll-apply">OK</button>';
					panel.style.display = 'block';
					panel.querySelector('.ll-apply').onclick = params;
				});
				break;
		}
	};
	window.addEventListener('unload', function () { navigator.sendBeacon && navigator.sendBeacon(url('Cleanup')); });
	go(1);
})(document.currentScript.previousElementSibling);
