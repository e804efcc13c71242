// ewlookup.js: the cascading lookup lists. A select x_<name> is refilled from the lookup page:
// GET ewlookup.aspx?s=<value of s_x_<name>>&f=<parent's selected value>, answered with a JSON array of
// [value, text] pairs. lft_x_<name> is "1" when the list is filtered by its parent.

// On load: [[child, parent, async], ...]
function ew_UpdateOpts(list) {
	for (var i = 0; i < list.length; i++)
		ew_UpdateOpt(list[i][0], list[i][1], list[i][2]);
}

// Refill the child select for the parent's value (a child that is its own parent is not filtered)
function ew_UpdateOpt(child, parent, async) {
	var elm = document.getElementById(child), s = document.getElementById("s_" + child);
	if (!elm || !s)
		return;
	var lft = document.getElementById("lft_" + child);
	var f = (child == parent) ? "" : document.getElementById(parent).value;
	if (lft && lft.value == "1" && f == "") {
		ew_FillOpts(elm, []);
		return;
	}
	var xhr = new XMLHttpRequest();
	xhr.open("GET", "ewlookup.aspx?s=" + encodeURIComponent(s.value) + "&f=" + encodeURIComponent(f), async);
	xhr.onreadystatechange = function() {
		if (xhr.readyState == 4 && xhr.status == 200)
			ew_FillOpts(elm, JSON.parse(xhr.responseText));
	};
	xhr.send(null);
}

// Replace the options by a "Please select" option and the [value, text] pairs, keeping the selected value
function ew_FillOpts(elm, opts) {
	var cur = elm.value;
	elm.options.length = 0;
	elm.options[0] = new Option(ewLanguage.Phrase("PleaseSelect"), "");
	for (var i = 0; i < opts.length; i++)
		elm.options[elm.options.length] = new Option(opts[i][1], opts[i][0], false, String(opts[i][0]) == cur);
}
