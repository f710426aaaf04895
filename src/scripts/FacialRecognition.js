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

// Lineup (Lineup.aspx with its frames Review.aspx and LineupImages.aspx), Crop, Zoom, Options.
// The workspace keeps the selected image in its txtSelectedO_ID ("O_ID,Review|Lineup"); the
// lineup frame's images are sent to the server in txtLineupImagesInfo, one ";" entry per slot
// of the shown page: "offset,O_ID,candidate,selected,ManipulatedO_ID,X,Y,Width,Height,
// Rotation,Brightness,Contrast,Mirror,InsertedO_ID" (modLineupFunctions.UpdateLineupImages).
var LN = (function () {
    var CROP = ["CropX", "CropY", "CropWidth", "CropHeight", "CropRotation", "CropBrightness", "CropContrast", "CropMirror"];
    var ACTION_FLAG = { DataandImages: "DataImg", Data: "Data", Zoom: "Zoom", Other: "Other", Linked: "Linked", Similar: "Similar",
        InsertRandom: "InsertRandom", InsertPosition: "InsertPosition", InsertCandRandom: "InsertCandRandom",
        InsertCandSimilar: "InsertCandSimilar", Print: "Print", Crop: "Crop", Remove: "Remove", Mark: "Mark" };
    var ACTION_BUTTON = { DataandImages: "btnDataImages", Data: "btnDataOnly", Zoom: "btnZoom", Other: "btnOtherViews",
        Linked: "btnLinkedImages", Similar: "btnSimilarImages", InsertRandom: "btnInsertRandom", InsertPosition: "btnInsertPosition",
        InsertCandRandom: "btnInsertCandidate", InsertCandSimilar: "btnInsertCandidateSimilar", Print: "btnPrint",
        Crop: "btnCrop", Remove: "btnRemoveImage", Mark: "btnMarkCandidate", Face: "InsertFace" };
    function top() { return window.parent && window.parent.document.getElementById("frameLineup") ? window.parent : window; }
    function el(doc, id) { return doc && doc.getElementById(id); }
    function val(doc, id) { var e = el(doc, id); return e ? e.value : ""; }
    function msg(n) { return val(top().document, "ScriptMsg" + n) || "Please select an image."; }
    function frame(name) {
        var f = top().document.getElementById(name);
        try { return f && (f.contentDocument || f.contentWindow.document); } catch (e) { return null; }
    }
    function panel(doc) { return doc.body ? doc.body.getAttribute("data-panel") : ""; }
    function images(doc) {
        if (!doc) return [];
        return Array.prototype.slice.call(doc.querySelectorAll("img.dwpImage")).sort(function (a, b) {
            return parseInt(a.id.substr(5), 10) - parseInt(b.id.substr(5), 10);
        });
    }
    function id(img) { return img.getAttribute("O_ID") || img.getAttribute("InsertedO_ID") || ""; }
    function info(doc) {
        return images(doc).map(function (img, k) {
            var f = [k, img.getAttribute("O_ID") || "", img.getAttribute("candidate") || "0",
                     img.getAttribute("data-selected") === "1" ? "True" : "False", img.getAttribute("ManipulatedO_ID") || ""];
            CROP.forEach(function (a) { f.push(img.getAttribute(a) || "0"); });
            return f.concat([img.getAttribute("InsertedO_ID") || ""]).join(",");
        }).join(";");
    }
    // the parent's copy of the lineup frame's images, for its own buttons
    function keep() {
        var t = top().document, doc = frame("frameLineup"), s = info(doc);
        if (el(t, "txtLineupImagesInfo")) el(t, "txtLineupImagesInfo").value = s;
        if (el(t, "txtLineupUpdate") && el(doc, "txtLineupUpdate")) el(t, "txtLineupUpdate").value = el(doc, "txtLineupUpdate").value;
        return true;
    }
    // the lineup frame posts its images back (the page applies them and shows them again)
    function postLineup(doc) {
        el(doc, "txtLineupImagesInfo").value = info(doc);
        el(doc, "txtLineupUpdate").value = "True";
        doc.forms[0].submit();
    }
    function selection() {
        var v = val(top().document, "txtSelectedO_ID").split(",");
        if (!v[0]) return null;
        var doc = frame(v[1] === "Lineup" ? "frameLineup" : "frameReview");
        var img = images(doc).filter(function (i) { return i.getAttribute("data-selected") === "1"; })[0] ||
                  images(doc).filter(function (i) { return id(i) === v[0]; })[0];
        if (img) img.setAttribute("data-selected", "1");
        return { id: v[0], panel: v[1], doc: doc, img: img };
    }
    function need(panelName) {
        var s = selection();
        if (!s || (panelName && s.panel !== panelName) || !s.img) { alert(msg(panelName === "Lineup" ? 3 : panelName === "Review" ? 2 : 1)); return null; }
        return s;
    }
    function copy(from, to, candidate) {
        ["O_ID", "link", "InsertedO_ID", "ManipulatedO_ID"].concat(CROP).forEach(function (a) { to.setAttribute(a, from ? (from.getAttribute(a) || "") : ""); });
        if (!from) CROP.forEach(function (a) { to.setAttribute(a, "0"); });
        to.setAttribute("candidate", candidate ? "1" : "0");
        to.src = from ? from.src : "./graphics/black_blank.jpg";
    }
    function empty(img) { return !id(img); }
    function candidates(doc, one) {
        if (val(doc, "txtAllowOnlyOneCandidate") !== "1") return true;
        images(doc).forEach(function (i) { if (i !== one) i.setAttribute("candidate", "0"); });
        return true;
    }
    // puts the review image src into the lineup at slot (1-based on the page; 0 = a random empty one)
    function insert(src, slot, candidate, post) {
        var doc = frame("frameLineup"), imgs = images(doc), target;
        if (!doc || !imgs.length) return false;
        if (val(doc, "txtLineupPreventDupsVal") === "1" && imgs.some(function (i) {
            return (i.getAttribute("O_ID") && i.getAttribute("O_ID") === src.getAttribute("O_ID")) ||
                   (src.getAttribute("link") && i.getAttribute("link") === src.getAttribute("link"));
        })) { alert(msg(5)); return false; }
        if (slot > 0) target = imgs[slot - 1];
        else {
            var free = imgs.filter(empty);
            if (!free.length) { alert(msg(4)); return false; }
            target = free[Math.floor(Math.random() * free.length)];
        }
        if (!target) { alert(msg(8)); return false; }
        copy(src, target, candidate);
        if (candidate) candidates(doc, target);
        if (post !== false) postLineup(doc);
        return true;
    }
    function stop() { var e = window.event; if (e) e.preventDefault(); }
    function action(doc, code) {
        var p = panel(doc), flag = el(doc, "txt" + p + (ACTION_FLAG[code] || "") + "Val"), t = top().document, b;
        if (!ACTION_BUTTON[code]) return;
        if (flag && flag.value === "0") { alert(msg(10)); return; }
        b = el(t, ACTION_BUTTON[code]);
        if (b) { keep(); b.click(); }
    }
    return { top: top, el: el, val: val, msg: msg, frame: frame, panel: panel, images: images, id: id, info: info, keep: keep,
             postLineup: postLineup, selection: selection, need: need, copy: copy, insert: insert, stop: stop, action: action,
             candidates: candidates, drag: null };
})();

// the images of both panels: select, click actions, drag and drop
function fnHighLightImage(img) {
    var doc = img.ownerDocument, t = LN.top().document;
    ["frameReview", "frameLineup"].forEach(function (f) {
        LN.images(LN.frame(f)).forEach(function (i) { i.removeAttribute("data-selected"); i.classList.remove("imgSelected"); });
    });
    if (!LN.id(img)) { if (LN.el(t, "txtSelectedO_ID")) LN.el(t, "txtSelectedO_ID").value = ""; return; }
    img.setAttribute("data-selected", "1");
    img.classList.add("imgSelected");
    if (LN.el(t, "txtSelectedO_ID")) LN.el(t, "txtSelectedO_ID").value = LN.id(img) + "," + LN.panel(doc);
}

function CheckClick() {
    var e = window.event, img = e && e.target;
    if (!img || e.button !== 2) return;
    fnHighLightImage(img);
    if (LN.id(img)) LN.action(img.ownerDocument, LN.val(img.ownerDocument, "txtRightClickVal"));
}

function fnHandleDragStart() {
    var e = window.event, img = e.target, doc = img.ownerDocument, p = LN.panel(doc);
    if (!LN.id(img) || LN.val(doc, "txt" + p + "DragVal") === "0") { e.preventDefault(); return; }
    e.dataTransfer.setData("text/plain", LN.id(img));
    LN.top().LN.drag = { panel: p, img: img };
}

function fnHandleDragOver() {
    var e = window.event;
    if (LN.panel(e.target.ownerDocument) === "Lineup") e.preventDefault();
}

function fnHandleDrop() {
    var e = window.event, target = e.target, doc = target.ownerDocument, d = LN.top().LN.drag, keep;
    e.preventDefault();
    LN.top().LN.drag = null;
    if (!d || LN.panel(doc) !== "Lineup" || d.img === target) return;
    if (d.panel === "Review") {
        LN.insert(d.img, LN.val(doc, "txtLineupRandomDragVal") === "1" ? 0 : LN.images(doc).indexOf(target) + 1, false);
        return;
    }
    keep = document.createElement("img");
    LN.copy(target, keep, target.getAttribute("candidate") === "1");
    LN.copy(d.img, target, d.img.getAttribute("candidate") === "1");
    LN.copy(LN.id(keep) ? keep : null, d.img, keep.getAttribute("candidate") === "1");
    LN.postLineup(doc);
}

window.addEventListener("load", function () {
    if (!document.body || !LN.panel(document)) return;
    // a right click on an image opens the panel's menu (the short one for an image without a
    // record); a click on an item runs its action
    document.addEventListener("contextmenu", function (e) {
        var img = e.target, menu;
        if (!img.classList || !img.classList.contains("dwpImage")) return;
        e.preventDefault();
        menu = LN.id(img) && document.querySelector(img.getAttribute("O_ID") ? ".contextMenu" : ".contextMenuNoRecord");
        if (menu) { menu.style.left = e.pageX + "px"; menu.style.top = e.pageY + "px"; menu.classList.remove("hidden"); }
    });
    document.addEventListener("click", function (e) {
        var item = e.target.closest("[data-action]");
        Array.prototype.forEach.call(document.querySelectorAll(".contextMenu, .contextMenuNoRecord"), function (m) { m.classList.add("hidden"); });
        if (item) LN.action(document, item.getAttribute("data-action"));
    });
    document.addEventListener("dblclick", function (e) {
        if (e.target.classList && e.target.classList.contains("dwpImage") && LN.id(e.target)) LN.action(document, LN.val(document, "txtLeftClickVal"));
    });
});

// Lineup.aspx: the loaded face (imgFace) in a window of its own
function fnShowFace() {
    window.open("ImagePopup.aspx", "ImagePopup", "width=400,height=500,resizable=yes");
}

// Review and LineupImages: full view of a panel, add all review images, the lineup frame's buttons
function fnToggleFullView(panelName) {
    var t = LN.top();
    LN.stop();
    LN.keep();
    t.__doPostBack("FullView", panelName);
}

function fnSelectAll() {
    var t = LN.top();
    LN.stop();
    LN.keep();
    t.__doPostBack("SelectAll", "");
}

function fnUpdatePanelImages() {
    document.getElementById("txtLineupImagesInfo").value = LN.info(document);
    return true;
}

function fnSaveLineup() {
    var imgs = LN.images(document);
    if (LN.val(document, "txtLineupRequireFullVal") === "1" && imgs.some(function (i) { return !LN.id(i); })) {
        alert("Every position of the lineup must hold an image before it is saved.");
        return false;
    }
    return fnUpdatePanelImages();
}

function fnSaveAsLineup() {
    return fnSaveLineup();
}

function fnPrintLineup() {
    LN.keep();
    LN.top().__doPostBack("PrintLineup", "");
    return false;
}

function fnAddToLineup() {
    LN.keep();
    LN.top().__doPostBack("AddToLineup", "");
    return false;
}

function fnConfirmDelete() {
    return window.confirm("Are you sure you want to delete this?");
}

// Lineup.aspx: the buttons of the workspace
function fnLineupFind() {
    var t = document, rev = LN.frame("frameReview");
    if (typeof RetrieveSearchData === "function" && !RetrieveSearchData()) return false;
    if (!rev || !LN.el(rev, "txttempXMLData")) return false;
    if (!LN.val(t, "txttempXMLData")) { alert(LN.msg(11)); return false; }
    if (LN.el(t, "txtSearchReason") && LN.el(rev, "txtSearchReason")) LN.el(rev, "txtSearchReason").value = LN.val(t, "txtSearchReason");
    LN.el(rev, "txttempXMLData").value = LN.val(t, "txttempXMLData");
    LN.el(rev, "txttempImageCategory").value = LN.val(t, "lstCategories");
    LN.el(rev, "txttempCustomSearch").value = LN.val(t, "lstCustomSearch");
    rev.forms[0].submit();
    return false;
}

// the lineup's images and the search form's criteria (kept by the server for the return)
function fnUpdateLineupImageInfo() {
    if (typeof RetrieveSearchData === "function") RetrieveSearchData();
    return LN.keep();
}

function fnSelected() {
    return LN.need() ? LN.keep() : false;
}

function fnDisplayDataImg() { return fnSelected(); }
function fnDisplayData() { return fnSelected(); }
function fnDisplayZoom() { return fnSelected(); }
function fnDisplayPrint() { return fnSelected(); }
function fnSimilarImages() { return fnSelected(); }
function fnCropImage() { return LN.need("Lineup") ? LN.keep() : false; }

function fnRetrieveImageTypes(type) {
    var s = LN.need(), rev = LN.frame("frameReview");
    if (!s || !rev) return false;
    LN.keep();
    rev.defaultView.__doPostBack("ImageSearchElement", s.id + ",," + LN.val(document, "lstCategories") + "," + type);
    return false;
}

function fnInsertImageRandom(candidate) {
    var s = LN.need("Review");
    if (s) LN.insert(s.img, 0, candidate);
    return false;
}

function fnInsertImagePosition() {
    var s = LN.need("Review"), n;
    if (!s) return false;
    n = parseInt(window.prompt(LN.msg(7), "1"), 10);
    if (n > 0) LN.insert(s.img, n, false);
    return false;
}

// the candidate goes into the lineup and the similar images search runs on it
function fnCandidateSimilarImages() {
    var s = LN.need("Review");
    if (!s || !LN.insert(s.img, 0, true, false)) return false;
    return LN.keep();
}

function fnRemoveLineupImage() {
    var s = LN.need("Lineup");
    if (!s) return false;
    LN.copy(null, s.img, false);
    s.img.removeAttribute("data-selected");
    LN.el(document, "txtSelectedO_ID").value = "";
    LN.postLineup(s.doc);
    return false;
}

function fnMarkUnmarkCandidate() {
    var s = LN.need("Lineup"), on;
    if (!s) return false;
    on = s.img.getAttribute("candidate") !== "1";
    s.img.setAttribute("candidate", on ? "1" : "0");
    if (on) LN.candidates(s.doc, s.img);
    LN.postLineup(s.doc);
    return false;
}

function fnResetSearch() {
    return window.confirm(LN.msg(6)) && LN.keep();
}

function fnSwitchDB() {
    LN.keep();
    __doPostBack("lstDatabases", "");
    return false;
}

// Crop.aspx: a box dragged on the image is the part to keep. The crop is sent in percent of the
// unrotated image (left, top, right, bottom: modImage.Image_Crop), so the box is turned back by
// the rotation shown and taken within the crop already made.
function fnRetrieve_Crop_Values() {
    var box = window.LNCrop, img = document.getElementById("fullimg"), q = {}, old, r, pts;
    document.getElementById("txtCropVal").value = "";
    if (!box || box.w < 2 || box.h < 2) return true;
    img.getAttribute("src").replace(/[?&]\s*([^=&]+)=([^&]*)/g, function (m, k, v) { q[k.trim()] = parseInt(v, 10) || 0; });
    old = q.X || q.Y || q.Width || q.Height ? [q.X, q.Y, q.Width, q.Height] : [0, 0, 100, 100];
    r = q.Rotation || 0;
    pts = [[box.x, box.y], [box.x + box.w, box.y + box.h]].map(function (p) {
        var u = p[0] / img.naturalWidth, v = p[1] / img.naturalHeight, x = u, y = v;
        if (r === 90) { x = v; y = 1 - u; } else if (r === 180) { x = 1 - u; y = 1 - v; } else if (r === 270) { x = 1 - v; y = u; }
        return [old[0] + x * (old[2] - old[0]), old[1] + y * (old[3] - old[1])];
    });
    document.getElementById("txtCropVal").value = [Math.min(pts[0][0], pts[1][0]), Math.min(pts[0][1], pts[1][1]),
        Math.max(pts[0][0], pts[1][0]), Math.max(pts[0][1], pts[1][1])].map(function (n) { return Math.max(0, Math.min(100, Math.round(n))); }).join(",");
    return true;
}

window.addEventListener("load", function () {
    var img = document.getElementById("fullimg"), mark = document.getElementById("divCropBox"), start = null;
    if (!img || !mark || !document.getElementById("txtCropVal")) return;
    function at(e) {
        var r = img.getBoundingClientRect(), k = img.naturalWidth / r.width;
        return { x: Math.max(0, Math.min(img.naturalWidth, Math.round((e.clientX - r.left) * k))),
                 y: Math.max(0, Math.min(img.naturalHeight, Math.round((e.clientY - r.top) * k))), k: k };
    }
    img.addEventListener("mousedown", function (e) { e.preventDefault(); start = at(e); });
    window.addEventListener("mousemove", function (e) {
        if (!start) return;
        var p = at(e), b = { x: Math.min(p.x, start.x), y: Math.min(p.y, start.y), w: Math.abs(p.x - start.x), h: Math.abs(p.y - start.y) };
        window.LNCrop = b;
        mark.style.cssText = "display:block;left:" + (img.offsetLeft + b.x / p.k) + "px;top:" + (img.offsetTop + b.y / p.k) + "px;width:" +
            (b.w / p.k) + "px;height:" + (b.h / p.k) + "px";
    });
    window.addEventListener("mouseup", function () { start = null; });
});

// Options.aspx: only the settings of the chosen group show
function fnOptionCategory(list) {
    Array.prototype.forEach.call(document.querySelectorAll("tr.optReview, tr.optLineup, tr.optSearch"), function (tr) {
        tr.style.display = tr.className === "opt" + list.value ? "" : "none";
    });
}

window.addEventListener("load", function () {
    var list = document.getElementById("lstOptionCategories");
    if (list && document.getElementById("txtLineupRows")) fnOptionCategory(list);
});

// Zoom.aspx: the increment must be a number before the server grows or shrinks the image
function fnZoomIncrement() {
    var v = document.getElementById("txtIncrement").value;
    if (isNaN(parseInt(v, 10))) { alert("The increment must be a number."); return false; }
    return true;
}
function btnZoomIn_onclick() { return fnZoomIncrement(); }
function btnZoomOut_onclick() { return fnZoomIncrement(); }
function btnReset_onclick() { return true; }

// Search.aspx: the result pager's Previous/Next image buttons post back through the hidden
// LinkButtons PrevImage and NextImage.
function HandlePrevClick() {
    __doPostBack("PrevImage", "");
    return false;
}

function HandleNextClick() {
    __doPostBack("NextImage", "");
    return false;
}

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
// Probe pages: ProbeAddMulti (the multi-file uploader), ProbeEdit (the image editor), VideoFrame
// (the video capture control) and Enhancements (the desktop enhancement tool that reads the .dwfr
// request). Each posts the same hidden fields, or calls the same ProbeInsert.asmx methods, as the
// old control did. Images travel as hex text (two uppercase digits a byte) in hidden fields and as
// base64 in SOAP.
var FRProbe = (function () {
    function el(id) { return document.getElementById(id); }
    function toHex(b) { var s = [], i; for (i = 0; i < b.length; i++) s.push((b[i] < 16 ? "0" : "") + b[i].toString(16)); return s.join("").toUpperCase(); }
    function fromHex(h) { var b = new Uint8Array(h.length / 2), i; for (i = 0; i < b.length; i++) b[i] = parseInt(h.substr(i * 2, 2), 16); return b; }
    function toBase64(b) { var s = "", i; for (i = 0; i < b.length; i += 0x8000) s += String.fromCharCode.apply(null, b.subarray(i, i + 0x8000)); return btoa(s); }
    function esc(s) { return String(s).replace(/&/g, "&amp;").replace(/</g, "&lt;").replace(/>/g, "&gt;"); }
    function jpeg(canvas) {
        return new Promise(function (ok) { canvas.toBlob(function (blob) { blob.arrayBuffer().then(function (a) { ok(new Uint8Array(a)); }); }, "image/jpeg", 0.92); });
    }
    // a 24-bit BMP of the canvas
    function bmp(canvas) {
        var w = canvas.width, h = canvas.height, row = (w * 3 + 3) & ~3, size = 54 + row * h, b = new Uint8Array(size), v = new DataView(b.buffer);
        var px = canvas.getContext("2d").getImageData(0, 0, w, h).data, x, y, p, q;
        b[0] = 66; b[1] = 77; v.setUint32(2, size, true); v.setUint32(10, 54, true); v.setUint32(14, 40, true); v.setInt32(18, w, true);
        v.setInt32(22, h, true); v.setUint16(26, 1, true); v.setUint16(28, 24, true); v.setUint32(34, row * h, true);
        for (y = 0; y < h; y++) for (x = 0; x < w; x++) { p = ((h - 1 - y) * w + x) * 4; q = 54 + y * row + x * 3; b[q] = px[p + 2]; b[q + 1] = px[p + 1]; b[q + 2] = px[p]; }
        return b;
    }
    // an image file or blob on a canvas of its own size
    function load(blob) {
        return createImageBitmap(blob).then(function (img) {
            var c = document.createElement("canvas"); c.width = img.width; c.height = img.height; c.getContext("2d").drawImage(img, 0, 0); return c;
        });
    }
    // one SOAP 1.1 call to ProbeInsert.asmx (on this site, whatever host the URL names); resolves
    // with the answer's values by name (the result and the ByRef parameters)
    function soap(url, method, args) {
        var body = args.map(function (a) { return "<" + a[0] + ">" + esc(a[1]) + "</" + a[0] + ">"; }).join("");
        return fetch(new URL(url, location.href).pathname, {
            method: "POST", headers: { "Content-Type": "text/xml; charset=utf-8", "SOAPAction": '"http://calnenex.com/' + method + '"' },
            body: '<?xml version="1.0" encoding="utf-8"?><soap:Envelope xmlns:soap="http://schemas.xmlsoap.org/soap/envelope/"><soap:Body><' +
                method + ' xmlns="http://calnenex.com/">' + body + "</" + method + "></soap:Body></soap:Envelope>"
        }).then(function (r) { return r.text(); }).then(function (text) {
            var doc = new DOMParser().parseFromString(text, "text/xml"), out = {}, n;
            var res = doc.getElementsByTagNameNS("http://calnenex.com/", method + "Response")[0];
            if (!res) { n = doc.getElementsByTagName("faultstring")[0]; throw new Error(n ? n.textContent : "The web service did not answer."); }
            for (n = res.firstElementChild; n; n = n.nextElementSibling) out[n.localName] = n.textContent;
            return out;
        });
    }
    function submit(field, value) { el(field).value = value; document.forms[0].submit(); }
    return { el: el, toHex: toHex, fromHex: fromHex, toBase64: toBase64, jpeg: jpeg, bmp: bmp, load: load, soap: soap, submit: submit };
})();

// ProbeAddMulti: each chosen file goes to AddProbe as JPEG; when all are in, the page posts back.
function fnUploadProbes() {
    var P = FRProbe, files = P.el("fileProbes").files, status = P.el("spnUploadStatus"), i = 0;
    if (!files.length) { status.textContent = "Choose one or more image files."; return; }
    P.el("btnUpload").disabled = true;
    (function next() {
        if (i >= files.length) { P.submit("txtOKCancel", "OK"); return; }
        var file = files[i++];
        status.textContent = "Adding " + file.name + " (" + i + " of " + files.length + ") ...";
        P.load(file).then(P.jpeg).then(function (bytes) {
            return P.soap(P.el("lblURL").value, "AddProbe", [["Site", P.el("txtSite").value], ["UserName", P.el("txtUserName").value],
                ["SSID", P.el("txtSS_ID").value], ["Probe", P.toBase64(bytes)]]);
        }).then(function (r) {
            if (r.AddProbeResult !== "OK") throw new Error(r.AddProbeResult);
            next();
        }).catch(function (e) { status.textContent = file.name + ": " + e.message; P.el("btnUpload").disabled = false; });
    })();
}

// ProbeEdit: rotate, mirror, crop (drag a box), brightness/contrast, eye positions (a button, then
// a click on the eye); Save posts the JPEG (and the BMP where BMP copies are kept) with the eyes.
var fnImageEdit = (function () {
    var P = FRProbe, work = null, sel = null, eyes = {}, eyeMode = null, drag = null;
    function show() {
        var c = P.el("cnvImageEdit"), g = c.getContext("2d");
        c.width = work.width; c.height = work.height; g.drawImage(work, 0, 0);
        g.strokeStyle = "#f00"; g.lineWidth = Math.max(1, Math.round(work.width / 200));
        if (sel) g.strokeRect(sel.x, sel.y, sel.w, sel.h);
        ["Left", "Right"].forEach(function (k) { if (eyes[k]) { g.beginPath(); g.arc(eyes[k].x, eyes[k].y, g.lineWidth * 4, 0, 7); g.stroke(); } });
    }
    function set(canvas) { work = canvas; sel = null; eyes = {}; show(); }
    function redraw(w, h, paint) { var c = document.createElement("canvas"); c.width = w; c.height = h; paint(c.getContext("2d")); set(c); }
    function point(e) {
        var c = P.el("cnvImageEdit"), r = c.getBoundingClientRect();
        return { x: Math.round((e.clientX - r.left) * c.width / r.width), y: Math.round((e.clientY - r.top) * c.height / r.height) };
    }
    function open(field) { return P.load(new Blob([P.fromHex(P.el(field).value)])).then(set); }
    window.addEventListener("load", function () {
        var c = P.el("cnvImageEdit");
        if (!c || !P.el("txtImageData").value) return;
        open("txtImageData");
        c.addEventListener("mousedown", function (e) { var p = point(e); if (eyeMode) { eyes[eyeMode] = p; eyeMode = null; show(); } else { drag = p; } });
        c.addEventListener("mousemove", function (e) {
            if (!drag) return;
            var p = point(e);
            sel = { x: Math.min(p.x, drag.x), y: Math.min(p.y, drag.y), w: Math.abs(p.x - drag.x), h: Math.abs(p.y - drag.y) }; show();
        });
        window.addEventListener("mouseup", function () { drag = null; });
    });
    return function (action, arg) {
        if (!work) return;
        var src = work, w = src.width, h = src.height, s = sel;
        if (action === "rotate") redraw(h, w, function (g) { g.translate(h / 2, w / 2); g.rotate(arg * Math.PI / 180); g.drawImage(src, -w / 2, -h / 2); });
        else if (action === "mirror") redraw(w, h, function (g) { g.translate(w, 0); g.scale(-1, 1); g.drawImage(src, 0, 0); });
        else if (action === "crop" && s && s.w > 1 && s.h > 1) redraw(s.w, s.h, function (g) { g.drawImage(src, -s.x, -s.y); });
        else if (action === "filter") redraw(w, h, function (g) {
            g.filter = "brightness(" + (100 + +P.el("rngBrightness").value) + "%) contrast(" + (100 + +P.el("rngContrast").value) + "%)"; g.drawImage(src, 0, 0);
        });
        else if (action === "eye") eyeMode = arg;
        else if (action === "original") open("txtOriginalImageData");
        else if (action === "save") P.jpeg(work).then(function (bytes) {
            P.el("txtImageData").value = P.toHex(bytes);
            if (P.el("txtBMPEnabled").value === "TRUE" && P.el("txtBMPImageData").value) {
                var b = P.bmp(work);
                P.el("txtBMPImageData").value = b.length <= (+P.el("txtBMPMaxSize").value || 100000) ? P.toHex(b) : "";
            }
            ["Left", "Right"].forEach(function (k) { P.el("txt" + k + "EyeX").value = eyes[k] ? eyes[k].x : 0; P.el("txt" + k + "EyeY").value = eyes[k] ? eyes[k].y : 0; });
            P.submit("txtImgManipulateOKCancel", "OK");
        });
    };
})();

// VideoFrame: the camera shows in the page; Take Frame posts the frame as JPEG hex (lblResult OK),
// a camera that cannot be had posts lblResult NOT OK with the reason. Capture tries again.
var fnCaptureRetry = (function () {
    var P = FRProbe;
    function start() {
        if (!navigator.mediaDevices || !navigator.mediaDevices.getUserMedia) { P.el("lblErrorMsg").value = "This browser gives no access to a camera."; P.submit("lblResult", "NOT OK"); return; }
        navigator.mediaDevices.getUserMedia({ video: true }).then(function (stream) {
            var video = P.el("vidCapture");
            video.srcObject = stream; P.el("divCapture").className = "";
            P.el("btnTakeFrame").onclick = function () {
                var c = document.createElement("canvas");
                c.width = video.videoWidth; c.height = video.videoHeight; c.getContext("2d").drawImage(video, 0, 0);
                stream.getTracks().forEach(function (t) { t.stop(); });
                P.jpeg(c).then(function (bytes) { P.el("lblVideoFrame").value = P.toHex(bytes); P.submit("lblResult", "OK"); });
            };
        }, function (e) { P.el("lblErrorMsg").value = e.message || String(e); P.submit("lblResult", "NOT OK"); });
    }
    window.addEventListener("load", function () {
        var s = P.el("lblSubmitting");
        if (P.el("vidCapture") && s && s.value === "SUBMITTING" && !P.el("lblResult").value) start();
    });
    return function () { if (window.event) window.event.preventDefault(); start(); };
})();

// Enhancements: the desktop tool's stand-in reads the .dwfr request (kept for the page's reloads);
// Done sends the chosen image as a probe (probe and video requests), then SessionFinished.
window.addEventListener("load", function () {
    var P = FRProbe, url = P.el("txtURL"), tool = P.el("divEdgeTool");
    if (!url || !tool) return;
    var request = url.value ? fetch(url.value).then(function (r) { return r.text(); }).then(function (t) { sessionStorage.setItem("FREdgeRequest", t); return t; })
                            : Promise.resolve(sessionStorage.getItem("FREdgeRequest"));
    request.then(function (text) {
        if (!text) return;
        var r = {}, status = P.el("spnEdgeStatus");
        text.split(/\r?\n/).forEach(function (l) { var i = l.indexOf(": "); if (i > 0) r[l.substr(0, i)] = l.substr(i + 2); });
        var sendsImage = r.Action === "Probe" || r.Action === "VideoGrabFrame", replace = r.Action === "Probe" && r.Mode !== "ADD";
        var who = [["Site", r.Site], ["UserName", r.UserName]];
        P.el("divEdgeRequest").textContent = "Request: " + r.Action + (r.Mode ? " (" + r.Mode + ")" : "");
        P.el("fileEdgeImage").parentNode.className = sendsImage ? "" : "hidden";
        tool.className = "edgeTool";
        P.el("btnEdgeDone").onclick = function () {
            var file = P.el("fileEdgeImage").files[0], send = Promise.resolve();
            if (sendsImage && file) send = P.load(file).then(P.jpeg).then(function (b) {
                return P.soap(r.URL, "SaveImage", who.concat([["ImageType", "JPG"], ["Image", P.toBase64(b)], ["OID", ""]]));
            }).then(function (a) {
                if (a.SaveImageResult !== "OK") throw new Error(a.SaveImageResult);
                return P.soap(r.URL, "AddProbeById", who.concat([["Mode", replace ? "REPLACE" : "ADD"], ["SSID", r.SS_ID], ["FPID", replace ? r.FP_ID : ""],
                    ["OID", a.OID], ["BMPOID", ""], ["LeftEyeX", 0], ["LeftEyeY", 0], ["RightEyeX", 0], ["RightEyeY", 0]]));
            }).then(function (a) { if (a.AddProbeByIdResult !== "OK") throw new Error(a.AddProbeByIdResult); });
            send.then(function () { return P.soap(r.URL, "SessionFinished", who.concat([["SSID", r.SS_ID], ["SessionId", r.SessionID]])); })
                .then(function (a) {
                    if (a.SessionFinishedResult !== "OK") throw new Error(a.SessionFinishedResult);
                    sessionStorage.removeItem("FREdgeRequest");
                    status.textContent = "Finished.";
                    location.href = "Enhancements.aspx?SS_ID=" + encodeURIComponent(P.el("txtSS_ID").value);
                }).catch(function (e) { status.textContent = e.message; });
        };
    });
});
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
    // the lineup workspace sends the criteria on to its review panel
    if (document.getElementById("frameReview")) return fnLineupFind();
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
// Print, PrintList, PrintDisplay, Report: the Print button prints the preview frame only.
function printInline() {
    var frame = document.getElementById("framePrint");
    var win = frame && frame.contentWindow;
    if (win) { win.focus(); win.print(); }
    return false;
}
