01062 Duplicate key value

      Reason: The row repeats the value of a unique key.

      Remedy: Change the key value or update the existing row.

00401 Cannot open database

      Reason: No database of that name is known.

      Remedy: Check the remotedbname lines of sql.ini.
