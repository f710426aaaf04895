-- Schema of the cases part (Sessions): the procedure named by the CheckViewAllProc setting.

-- ViewAll is 1 when the user may see and search every user's cases (no 'ViewAll' denied to
-- him), else 0. Called by the logon as {? = call fr_check_view_all(Site, UserName, ViewAll OUT)}:
-- the return value is "ReturnCode" (0), the output parameter "ViewAll".
CREATE FUNCTION fr_check_view_all(p_site varchar, p_username varchar, OUT "ReturnCode" int, OUT "ViewAll" varchar) LANGUAGE sql STABLE AS $$
    SELECT 0, CASE WHEN EXISTS (SELECT 1 FROM users u JOIN denied_actions d ON d."U_ID" = u."U_ID"
                             WHERE upper(u."UserName") = upper(p_username) AND d."Code" = 'ViewAll') THEN '0' ELSE '1' END
$$;
