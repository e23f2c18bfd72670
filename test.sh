#!/usr/bin/env bash
# Starts the site, loads the test data and runs the tests against it.
set -euo pipefail
cd "$(dirname "$0")"
bash start.sh
mariadb --socket=.run/mysqld.sock -uroot questionreport <tests/data.sql
dotnet test tests/QuestionReport.Tests.vbproj
