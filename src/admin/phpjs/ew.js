// ew.js: the client functions that the admin pages' markup calls (validation, sort, row highlight, phrases).
// The master page writes "var EW_PHRASES = {...};" before it loads this script.

// Phrases for messages: EW_PHRASES[id], or the id itself when it is missing
var ewLanguage = {
	Phrase: function(id) {
		var phrases = (typeof EW_PHRASES != "undefined") ? EW_PHRASES : {};
		return phrases.hasOwnProperty(id) ? phrases[id] : id;
	}
};

// Page object; the markup sets ValidateForm, Form_CustomValidate and ValidateRequired on it
function ew_Page(name) {
	this.Name = name;
}

// For a form's onsubmit: "return page.SubmitForm(this);" runs ValidateForm when ValidateRequired is set
ew_Page.prototype.SubmitForm = function(fobj) {
	return !this.ValidateRequired || this.ValidateForm(fobj);
};

// True when a text field, select or radio/checkbox group has a value
function ew_HasValue(elm) {
	var i;
	if (elm.options) {
		for (i = 0; i < elm.options.length; i++)
			if (elm.options[i].selected && elm.options[i].value != "")
				return true;
		return false;
	}
	if (elm.length) {
		for (i = 0; i < elm.length; i++)
			if (ew_HasValue(elm[i]))
				return true;
		return false;
	}
	if (elm.type == "checkbox" || elm.type == "radio")
		return elm.checked;
	return elm.value.replace(/^\s+|\s+$/g, "") != "";
}

// Show a validation message, focus the field and stop the submit
function ew_OnError(page, elm, msg) {
	alert(msg);
	if (elm.focus)
		elm.focus();
	else if (elm.length && elm[0].focus)
		elm[0].focus();
	return false;
}

// dd/mm/yyyy, optionally followed by H:m:s ("" passes: required is checked separately)
function ew_CheckEuroDate(value) {
	if (value == "")
		return true;
	var m = /^\s*(\d{1,2})\/(\d{1,2})\/(\d{4})(\s+(\d{1,2}):(\d{1,2}):(\d{1,2}))?\s*$/.exec(value);
	if (!m)
		return false;
	var d = new Date(m[3], m[2] - 1, m[1]);
	return d.getDate() == m[1] && d.getMonth() == m[2] - 1 && (!m[4] || (m[5] < 24 && m[6] < 60 && m[7] < 60));
}

// A decimal number, "" passes
function ew_CheckNumber(value) {
	return value == "" || /^\s*[+-]?(\d+\.?\d*|\.\d+)([eE][+-]?\d+)?\s*$/.test(value);
}

// An e-mail address, "" passes
function ew_CheckEmail(value) {
	return value == "" || /^[\w.+-]+@[\w-]+(\.[\w-]+)+$/.test(value);
}

// The row being validated, by field name, for Form_CustomValidate: ew_Row["Price"]
var ew_Row = {};

// Copy the form's x<infix>_<field> values into ew_Row
function ew_ElementsToRow(fobj, infix) {
	var prefix = "x" + infix + "_", row = {}, i, elm, name;
	for (i = 0; i < fobj.elements.length; i++) {
		elm = fobj.elements[i];
		if (!elm.name || elm.name.indexOf(prefix) != 0)
			continue;
		name = elm.name.substr(prefix.length);
		if (!row.hasOwnProperty(name))
			row[name] = "";
		if ((elm.type == "checkbox" || elm.type == "radio") && !elm.checked)
			continue;
		row[name] = (row[name] == "") ? elm.value : row[name] + "," + elm.value;
	}
	ew_Row = row;
	return row;
}

// Column header click: go to the sort URL
function ew_Sort(e, url, type) {
	window.location.href = url;
}

// Row highlight and selection
function ew_MouseOver(e, row) {
	row.classList.add("ewTableHighlightRow");
}

function ew_MouseOut(e, row) {
	row.classList.remove("ewTableHighlightRow");
}

function ew_Click(e, row) {
	row.classList.toggle("ewTableSelectRow");
}
