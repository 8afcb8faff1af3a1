-- Stands in for SQL Server: the T-SQL pieces PostgreSQL lacks, created in every database the
-- SQL Server stand-in serves: string + (text and varchar), LEN(x), SCOPE_IDENTITY() (= lastval()).
create function public.tsql_concat(text, text) returns text language sql immutable as 'select $1 || $2';
create function public.tsql_concat(varchar, varchar) returns text language sql immutable as 'select $1::text || $2::text';
create operator public.+ (leftarg = text, rightarg = text, function = public.tsql_concat);
create operator public.+ (leftarg = varchar, rightarg = varchar, function = public.tsql_concat);
create function public.len(text) returns int language sql immutable as 'select length(rtrim($1))';
create function public.scope_identity() returns numeric language plpgsql as
  'begin return lastval(); exception when others then return null; end';
