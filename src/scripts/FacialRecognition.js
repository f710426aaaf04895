// Client script of the pages. The logon and registration pages post what the browser can tell
// about the client in hidden fields: the screen size, whether the desktop enhancement tool is
// present (a browser cannot tell: "OFF"), the machine name (the host name the page was loaded
// from) and the local user name (the name typed on the page, where one is typed).
(function () {
    function field(id) { return document.getElementById(id); }

    function fillClientFields() {
        var f;
        if ((f = field("txtScreenResolution"))) f.value = screen.height + "," + screen.width;
        if ((f = field("txtEdgePresent")) && !f.value) f.value = "OFF";
        if ((f = field("lblHostName")) && !f.value) f.value = location.hostname;
        if ((f = field("lblLocalUserName"))) {
            var typed = field("txtUserName");
            if (typed && typed.value) f.value = typed.value;
        }
    }

    window.addEventListener("load", function () {
        fillClientFields();
        var form = document.forms[0];
        if (form) {
            form.addEventListener("submit", fillClientFields);
            // __doPostBack submits without a submit event
            var submit = form.submit;
            form.submit = function () { fillClientFields(); submit.call(form); };
        }
        var hit = field("lblHitOK");
        if (hit && hit.value === "1" && typeof __doPostBack === "function") {
            hit.value = "";
            __doPostBack("HitOKClick", "");
        }
    });
})();

// Sessions, Session: the delete, undelete and delete-session links and buttons go ahead only
// when the user confirms.
function fnConfirm() {
    return window.confirm("Are you sure?");
}

// The record forms (TabbedForm.aspx, shown in a frame) and the pages that host them: DataFilter,
// DataFilterRelational, Relational, DataRelational, DataDisplayFrame (also Search and the lineup
// criteria pages). A search form's inputs carry class tfField with data-tag (the field) and
// data-part (Value, Value1, Value2, or Code for a list of codes); RetrieveSearchData packs them
// into the host's txttempXMLData as the record XML PMXML reads:
//   <Record><Field Tag=".."><Value>..</Value></Field><Field Tag=".."><Code Value=".." On="1"/>..</Field></Record>
// A related-database link posts the host's RelationalClick with txttempRelational "<D_ID>;<key>",
// an address link its AddressClick with txttempAddressProc.
function tfXmlText(s) {
    return String(s).replace(/&/g, "&amp;").replace(/</g, "&lt;").replace(/>/g, "&gt;").replace(/"/g, "&quot;");
}

function tfCollect(doc) {
    var parts = {}, order = [], els = doc.querySelectorAll(".tfField"), i, j, el, tag, part, xml;
    for (i = 0; i < els.length; i++) {
        el = els[i];
        tag = el.getAttribute("data-tag");
        part = el.getAttribute("data-part");
        if (!parts[tag]) { parts[tag] = ""; order.push(tag); }
        if (part === "Code") {
            for (j = 0; j < el.options.length; j++) {
                parts[tag] += '<Code Value="' + tfXmlText(el.options[j].value) + '" On="' + (el.options[j].selected ? 1 : 0) + '"/>';
            }
        } else {
            parts[tag] += "<" + part + ">" + tfXmlText(el.value) + "</" + part + ">";
        }
    }
    xml = "<Record>";
    for (i = 0; i < order.length; i++) xml += '<Field Tag="' + tfXmlText(order[i]) + '">' + parts[order[i]] + "</Field>";
    return xml + "</Record>";
}

// on a host page: the criteria of the form in its frameForm into txttempXMLData
function RetrieveSearchData() {
    var data = document.getElementById("txttempXMLData"), frame = document.getElementById("frameForm"), doc = null;
    if (!data) return true;
    try { doc = frame && (frame.contentDocument || frame.contentWindow.document); } catch (e) { doc = null; }
    if (!doc || !doc.getElementById("tabbedForm")) {
        alert("The search form has not finished loading.");
        return false;
    }
    data.value = tfCollect(doc);
    return true;
}

function btnFind_onclick() {
    return RetrieveSearchData();
}

// in the form's frame: post the host page's hidden link button after setting its hidden field
function tfPostHost(field, value, target) {
    var host = window.parent, input;
    if (!host || host === window || typeof host.__doPostBack !== "function") return false;
    input = host.document.getElementById(field);
    if (!input || !host.document.getElementById(target)) return false;
    input.value = value;
    if (typeof host.RetrieveSearchData === "function" && !host.RetrieveSearchData()) return false;
    host.__doPostBack(target, "");
    return false;
}

function tfRelational(link) {
    return tfPostHost("txttempRelational", link.getAttribute("data-database") + ";" + link.getAttribute("data-key"), "RelationalClick");
}

function tfAddress(link) {
    return tfPostHost("txttempAddressProc", link.getAttribute("data-proc"), "AddressClick");
}

// MapForm.aspx: the map service cannot be had here; its panel shows the address the page was given
// (MapLabel) at the zoom asked for (MapZoom).
window.addEventListener("load", function () {
    var canvas = document.getElementById("mapCanvas"), label = document.getElementById("MapLabel"), zoom = document.getElementById("MapZoom");
    if (!canvas || !label) return;
    canvas.textContent = label.value ? "Map of " + label.value + (zoom && zoom.value ? " (zoom " + zoom.value + ")" : "") : "No address to map.";
});
