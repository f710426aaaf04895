-- Criteria search (Search.aspx): a function to name in the DataProc setting. Search.aspx calls it as
-- {call <DataProc>(O_ID, R_ID, D_ID)} for each result and shows the first row's non-empty columns
-- (column name, then value) under the image.
CREATE FUNCTION record_summary(p_o_id text, p_r_id text, p_d_id text) RETURNS TABLE ("Name" text, "DOB" text)
LANGUAGE sql STABLE AS $$
    SELECT btrim(concat_ws(', ', nullif(ln."Value", ''), nullif(fn."Value", ''))), coalesce(dob."Value", '')
    FROM records r
    LEFT JOIN record_values ln ON ln."R_ID" = r."R_ID" AND ln."Tag" = 'LastName'
    LEFT JOIN record_values fn ON fn."R_ID" = r."R_ID" AND fn."Tag" = 'FirstName'
    LEFT JOIN record_values dob ON dob."R_ID" = r."R_ID" AND dob."Tag" = 'DOB'
    WHERE r."R_ID"::text = lower(btrim(p_r_id, '{}'))
$$;
