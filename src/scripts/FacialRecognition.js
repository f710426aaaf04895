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

// Compare.aspx and Chart.aspx: the face compare and chart controls. The page puts both images in
// hidden fields as hex text (two hex digits a byte); the script shows them and posts the same
// hidden fields the control would: txtFaceCompareOKCancel "OK" (back to the case) or "ERROR" with
// txtRedirect "REDIRECT" (on to the plain side-by-side page); txtChartOKCancel "OK" with the
// annotations and eye positions (pixels of the picture), or "CANCEL".
function fnHexImage(hex) {
    var s = "";
    for (var i = 0; i + 1 < hex.length; i += 2) s += String.fromCharCode(parseInt(hex.substr(i, 2), 16));
    return "data:image/jpeg;base64," + btoa(s);
}

function fnPostFields(values) {
    for (var id in values) document.getElementById(id).value = values[id];
    document.forms[0].submit();
}

// shows the control's rows when the page asks for it (Flag = Value) and both images came
function fnShowControl(flag, value, images, rows) {
    var f = document.getElementById(flag);
    if (!f || f.value !== value) return false;
    for (var img in images) {
        var hex = document.getElementById(images[img]).value;
        if (!hex) return false;
        document.getElementById(img).src = fnHexImage(hex);
    }
    for (var i = 0; i < rows.length; i++) document.getElementById(rows[i]).className = "";
    var loading = document.getElementById("lblLoadingControl");
    if (loading) loading.style.display = "none";
    return true;
}

function fnFaceCompareDone(ok) {
    fnPostFields({ txtFaceCompareOKCancel: ok ? "OK" : "ERROR", txtRedirect: ok ? "" : "REDIRECT" });
}

function fnChartShowEyes(who) {
    var v = function (id) { return document.getElementById("txt" + who + id).value; };
    document.getElementById("lbl" + "Chart" + who + "Eyes").innerHTML =
        "Right eye " + v("RightEyeX") + ", " + v("RightEyeY") + " &nbsp; Left eye " + v("LeftEyeX") + ", " + v("LeftEyeY");
}

function fnChartEye(e, who) {
    var img = e.target, r = img.getBoundingClientRect();
    var x = Math.round((e.clientX - r.left) * img.naturalWidth / r.width);
    var y = Math.round((e.clientY - r.top) * img.naturalHeight / r.height);
    var eye = x < img.naturalWidth / 2 ? "RightEye" : "LeftEye";
    document.getElementById("txt" + who + eye + "X").value = x;
    document.getElementById("txt" + who + eye + "Y").value = y;
    fnChartShowEyes(who);
}

function fnChartDone(ok) {
    if (!ok) { fnPostFields({ txtChartOKCancel: "CANCEL" }); return; }
    fnPostFields({
        txtProbeAnnotations: document.getElementById("txtChartProbeNotes").value,
        txtGalleryAnnotations: document.getElementById("txtChartGalleryNotes").value,
        txtChartOKCancel: "OK"
    });
}

window.addEventListener("load", function () {
    fnShowControl("lblComparing", "COMPARING", { imgCompareLeft: "txtImageLeftData", imgCompareRight: "txtImageRightData" },
        ["rowFaceCompare", "rowFaceCompareButtons"]);
    if (fnShowControl("lblCharting", "CHARTING", { imgChartProbe: "txtProbeImageData", imgChartGallery: "txtGalleryImageData" },
        ["rowChart", "rowChartButtons"])) {
        document.getElementById("txtChartProbeNotes").value = document.getElementById("txtProbeAnnotations").value;
        document.getElementById("txtChartGalleryNotes").value = document.getElementById("txtGalleryAnnotations").value;
        fnChartShowEyes("Probe");
        fnChartShowEyes("Gallery");
    }
});
