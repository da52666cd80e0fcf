#!/usr/bin/env python3
"""Creates a database for the SQL Server stand-in (tds_server.py): <datafolder>/<DBNAME>.db from schema.sql,
plus sample_data.sql with --sample. An existing file of that name is replaced."""
import argparse, os, sqlite3

here = os.path.dirname(os.path.abspath(__file__))
p = argparse.ArgumentParser()
p.add_argument('datafolder')
p.add_argument('dbname')
p.add_argument('--sample', action='store_true')
a = p.parse_args()
os.makedirs(a.datafolder, exist_ok=True)
path = os.path.join(a.datafolder, a.dbname + '.db')
if os.path.exists(path):
    os.remove(path)
conn = sqlite3.connect(path)
for name in ['schema.sql'] + (['sample_data.sql'] if a.sample else []):
    with open(os.path.join(here, name), encoding='utf-8') as f:
        conn.executescript(f.read())
conn.commit()
conn.close()
print(path)
