// Client script of the grid pages: the page object, phrases, field checks, and adding and deleting grid rows

// A page's script object; the page's markup adds its members (ValidateForm, ...)
function ew_Page(name) {
	this.Name = name;
}

// Phrases of the page's script; a missing phrase gives "", as on the server
var ewLanguage = {
	Phrases: { ShowHighlight: "Show highlight", HideHighlight: "Hide highlight" },
	Phrase: function(id) {
		return this.Phrases[id] || "";
	}
};

// Whether a field of row <infix> (named x<infix>_...) that the user fills in holds a value; a deleted row holds none
function ew_HasValue(fobj, infix) {
	var action = fobj.elements["k" + infix + "_action"];
	if (action && (action.value == "delete" || action.value == "insertdelete"))
		return false;
	for (var i = 0; i < fobj.elements.length; i++) {
		var elm = fobj.elements[i];
		if (elm.name.indexOf("x" + infix + "_") == 0 && elm.type != "hidden" && elm.value != "")
			return true;
	}
	return false;
}

// An empty value or a whole number
function ew_CheckInteger(value) {
	return value == "" || /^[+-]?\d+$/.test(value);
}

// Tells the user what is wrong with a field and takes them to it; the form is not sent
function ew_OnError(page, elm, msg) {
	alert(msg);
	elm.focus();
	return false;
}

// Adds a copy of the grid's template row (its names hold $rowindex$) as the next row, and counts it in key_count
function ew_AddGridRow(el) {
	var grid = el.closest(".ewGridContent");
	var template = grid.querySelector("tr.ewTemplate");
	var count = grid.querySelector("input[name='key_count']");
	var index = parseInt(count.value, 10) + 1;
	var row = document.createElement("tr");
	row.innerHTML = template.innerHTML.split("$rowindex$").join(index);
	row.id = template.id.replace(/^r0_/, "r" + index + "_");
	row.setAttribute("data-rowindex", index);
	template.parentNode.insertBefore(row, template);
	count.value = index;
}

// Hides a row; its k<n>_action tells the server to leave it out (delete, or insertdelete for a new row)
function ew_DeleteGridRow(el, page, index) {
	var action = document.getElementById("k" + index + "_action");
	action.value = (action.value == "insert") ? "insertdelete" : "delete";
	el.closest("tr").style.display = "none";
}
