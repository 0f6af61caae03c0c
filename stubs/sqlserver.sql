-- Stand-in for SQL Server's dialect on PostgreSQL: the program's SQL calls isnull(a, b) and
-- joins strings with '+'. Safe to load again.
create or replace function isnull(anycompatible, anycompatible) returns anycompatible
  as 'select coalesce($1, $2)' language sql immutable;
do $$
begin
  if not exists (select 1 from pg_operator where oprname = '+'
                 and oprleft = 'text'::regtype and oprright = 'text'::regtype) then
    create operator + (leftarg = text, rightarg = text, function = textcat);
  end if;
end $$;
