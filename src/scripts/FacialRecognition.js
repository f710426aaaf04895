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
