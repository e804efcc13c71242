// calendar.js: a small stand-in for the date-picker library behind Calendar.setup({inputField, ifFormat, button}),
// served at admin/calendar.js. Clicking the button opens a month grid with previous/next month; clicking a day writes
// the date into the input field in ifFormat (%d, %m, %Y, %H, %M, %S).
var Calendar = {
	months: ["January", "February", "March", "April", "May", "June", "July", "August", "September", "October",
		"November", "December"],
	popup: null,

	setup: function(opts) {
		var btn = document.getElementById(opts.button);
		btn.onclick = function() {
			Calendar.show(opts, btn, Calendar.parse(document.getElementById(opts.inputField).value, opts.ifFormat));
		};
	},

	// The date in value, read in the order of the format's fields, or now
	parse: function(value, fmt) {
		var keys = fmt.match(/%[dmYHMS]/g) || [], nums = value.match(/\d+/g) || [], v = {}, i;
		for (i = 0; i < keys.length && i < nums.length; i++)
			v[keys[i]] = parseInt(nums[i], 10);
		var d = new Date(v["%Y"], v["%m"] - 1, v["%d"], v["%H"] || 0, v["%M"] || 0, v["%S"] || 0);
		return (v["%Y"] && d.getDate() == v["%d"] && d.getMonth() == v["%m"] - 1) ? d : new Date();
	},

	format: function(d, fmt) {
		var v = {d: d.getDate(), m: d.getMonth() + 1, Y: d.getFullYear(), H: d.getHours(), M: d.getMinutes(), S: d.getSeconds()};
		return fmt.replace(/%([dmYHMS])/g, function(all, c) {
			return (c != "Y" && v[c] < 10) ? "0" + v[c] : String(v[c]);
		});
	},

	close: function() {
		if (Calendar.popup)
			Calendar.popup.parentNode.removeChild(Calendar.popup);
		Calendar.popup = null;
	},

	// The popup under the button with the month of d
	show: function(opts, btn, d) {
		Calendar.close();
		var y = d.getFullYear(), m = d.getMonth(), first = new Date(y, m, 1).getDay(), days = new Date(y, m + 1, 0).getDate();
		var cell = '<td style="cursor:pointer;padding:2px 4px;text-align:center" ';
		var html = '<table cellspacing="0"><tr>' + cell + 'data-step="-1">&lt;</td><td colspan="4" style="text-align:center">' +
			Calendar.months[m] + " " + y + "</td>" + cell + 'data-step="1">&gt;</td>' + cell + 'data-close="1">x</td></tr><tr>';
		var i, names = ["Su", "Mo", "Tu", "We", "Th", "Fr", "Sa"];
		for (i = 0; i < 7; i++)
			html += '<td style="padding:2px 4px;text-align:center">' + names[i] + "</td>";
		html += "</tr><tr>";
		for (i = 0; i < first; i++)
			html += "<td></td>";
		for (i = 1; i <= days; i++)
			html += (i > 1 && (first + i - 1) % 7 == 0 ? "</tr><tr>" : "") + cell + 'data-day="' + i + '">' + i + "</td>";
		var div = document.createElement("div"), r = btn.getBoundingClientRect();
		div.style.cssText = "position:absolute;z-index:1000;background:#fff;border:1px solid #888;font:12px sans-serif;left:" +
			(r.left + window.pageXOffset) + "px;top:" + (r.bottom + window.pageYOffset) + "px";
		div.innerHTML = html + "</tr></table>";
		div.onclick = function(e) {
			var t = e.target, step = t.getAttribute("data-step"), day = t.getAttribute("data-day");
			if (step)
				Calendar.show(opts, btn, new Date(y, m + parseInt(step, 10), 1, d.getHours(), d.getMinutes(), d.getSeconds()));
			else if (day) {
				document.getElementById(opts.inputField).value =
					Calendar.format(new Date(y, m, parseInt(day, 10), d.getHours(), d.getMinutes(), d.getSeconds()), opts.ifFormat);
				Calendar.close();
			} else if (t.getAttribute("data-close"))
				Calendar.close();
		};
		Calendar.popup = document.body.appendChild(div);
	}
};
